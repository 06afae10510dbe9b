#Region "IMPORTS"

Imports System.IO
Imports ADODB

#End Region

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "DECLARATIONS"

    Private mbInProcess_ItemStatusRefresh As Boolean 'flag to indicate if there is a routine in progress
    Private mlngInspectionsProcessed As Long         'count of the mainline insp's completed
    Private mbIncompatibleTemplates As Boolean        'flag to note when settings are not complete (cannot convert data)
    Private mlngInpectionsAdded As Long              'count of items actually processed (not sure how different than mlngInspectionsProcessed)

#End Region
#Region "DATA VIEW FUNCTIONS/ROUTINES"

    ''' <summary>Element change routine that will check the data state and update accordingly.</summary>
    ''' <remarks></remarks>
    Private Sub ItemStatusRefresh(ByVal objLI As ListViewItem)
        'called at initial refresh (may not be in processing list)
        'called in the processing loop
        Dim blnTooLong As Boolean
        Dim intMainlineCount, intManholeCount As Integer        'record counts per inspection type
        Dim conInspection As Connection                         'the inspection database connection
        Dim intLateralCount As Integer
        Dim strVideoDestination As String                       'full path for where the video will be places
        Dim InspectionDir As DirectoryInfo = Nothing
        Dim objRs_Library As ADOR.Recordset                     'new, added, or untested
        Dim strInspectionAge As String
        Dim strDestinationDBPath As String                      'the location where the db will be placed
        Dim strDestinationFolder As String = ""
        Dim strArchiveStatus As String                          'status from the archive perspective
        Dim strCopyLogPath As String                            'the path where we look for the copylog file
        Dim strIconNameStaging As String = ""                   'the icon to use based on the status
        Dim strDBName As String
        Dim strInspectionFolder As String                       'the name of the inspection folder
        Dim strLibraryStatus As String                          'the foreign status of the Library with regard to the inspection
        Dim strIconNameMH As String = ""                        'for pipe only, select the mh icon to use

        'Initializations
        strDestinationDBPath = ""
        strVideoDestination = ""
        conInspection = Nothing
        objRs_Library = Nothing

        Try
            Try
                Dim strTransferStatus As String                 'status from the transfer history perspective
                Dim strDestinationGroup As String

                mbInProcess_ItemStatusRefresh = True
                pgbStatus.Increment(1)
                ssMain.Refresh()

                'Initialize local vars
                strInspectionAge = ""
                strLibraryStatus = ""
                strTransferStatus = ""

                ' objLI.Name holds the full path of the inspection database. For example,
                ' C:\Staging\Run42\Run42.mdb gives the name Run42.mdb and the folder name Run42.
                strDBName = System.IO.Path.GetFileName(objLI.Name)
                InspectionDir = New DirectoryInfo(System.IO.Path.GetDirectoryName(objLI.Name))
                strInspectionFolder = InspectionDir.Name

                'check for the archive location, and if it is there then get the info needed to test the item state
                If Directory.Exists(mstrArchiveDir) Then
                    'Names and paths
                    If My.Settings.GroupChrono Then
                        strDestinationGroup = Path.Combine(mstrArchiveDir, strInspectionFolder)
                    Else
                        strDestinationGroup = Path.Combine(mstrArchiveDir, strInspectionFolder)
                    End If
                Else
                    ' With no archive directory the group is empty, so the Path.Combine calls
                    ' below produce bare relative names such as Run42.mpg.
                    strDestinationGroup = ""
                End If

                'Set the Video Destination and test length
                strVideoDestination = Path.Combine(strDestinationGroup, strInspectionFolder & ".mpg")
                ' A path over 255 characters is only flagged here. The flag later blocks the
                ' transfer and turns the icon red.
                If strVideoDestination.Length > 255 Then
                    blnTooLong = True
                    NETLog.LogFlow("Inspection Name Warning: Video path too long", NETLog.enuCommonEvent.ceNA, 0)
                End If

                'condition on the testdatasync option 
                If mbTransferDisabled Then
                    'don't care about archive state or path; just use inspection source path
                    strDestinationDBPath = objLI.Name
                Else
                    'inspection database destination path
                    strDestinationDBPath = Path.Combine(strDestinationGroup, strDBName)
                End If
                ' This value can be replaced with [Unspecified] below when no archive directory
                ' exists.
                objLI.SubItems("DestinationDBPath").Text = strDestinationDBPath

                'inspection folder destination path
                Try
                    ' If this throws, strDestinationFolder stays empty. Directory.Exists then
                    ' returns false, so the item reads as Not Archived or Archived [Other].
                    strDestinationFolder = System.IO.Path.GetDirectoryName(strDestinationDBPath)
                Catch pex As System.IO.PathTooLongException
                    NETLog.LogFlow(pex.Message, NETLog.enuCommonEvent.ceNA, 0)
                Catch ex As Exception
                    NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
                End Try

                'Check the dates per the archive destination
                If InspectionDir.Exists Then
                    strCopyLogPath = System.IO.Path.Combine(InspectionDir.FullName, "CopyLog.txt")
                    'this is the path to the file that will be checked
                    strInspectionAge = AgeFormat(InspectionDir.CreationTime)
                Else
                    strCopyLogPath = System.IO.Path.Combine(strDestinationGroup, "CopyLog.txt")
                End If

                'check the age of the inspection
                'if copylog exits, keep the date of the file for display, and mark for non-transfer reason
                If File.Exists(strCopyLogPath) Then
                    ' Later steps can still replace this status: a path that is too long or an
                    ' inspection already in the library takes precedence, because the last
                    ' assignment wins.
                    strTransferStatus = "Will Not Transfer (Previously Copied)"
                    If Not Directory.Exists(mstrArchiveDir) Then
                        objLI.SubItems("DestinationDBPath").ForeColor = Color.Gray
                        strArchiveStatus = "No Archive Specified"
                        'Output the folder [Unspecified]
                        objLI.SubItems("DestinationDBPath").Text = "[Unspecified]"
                    Else
                        If Directory.Exists(strDestinationFolder) Then
                            strArchiveStatus = "Archived"
                        Else
                            strArchiveStatus = "Archived [Other]"
                        End If
                    End If
                Else    'not previously copied
                    If Not Directory.Exists(mstrArchiveDir) Then
                        objLI.SubItems("DestinationDBPath").ForeColor = Color.Gray
                        strArchiveStatus = "No Archive Specified"
                        'Output the folder [Unspecified]
                        objLI.SubItems("DestinationDBPath").Text = "[Unspecified]"
                        strTransferStatus = "Will Not Transfer (No Archive)"
                    Else
                        If Directory.Exists(strDestinationFolder) Then
                            objLI.SubItems("DestinationDBPath").ForeColor = Color.Black
                            strArchiveStatus = "Archived"
                        Else
                            strArchiveStatus = "Not Archived"
                            objLI.SubItems("DestinationDBPath").ForeColor = Color.Gray
                        End If
                    End If
                End If

                'if path is too long them mark for non-transfer reason
                If blnTooLong Then
                    strTransferStatus = "Will Not Transfer (Path too Long)"
                End If

                'On datasync, update the subitems
                If Not mbTransferDisabled Then
                    'check the inspection age
                    'populate the subitem
                    objLI.SubItems("Age").Text = strInspectionAge

                    'populate the subitem
                    objLI.SubItems("ArchiveStatus").Text = strArchiveStatus
                End If

                ' For SQL Server this is reset to [Unspecified], and the library check below can
                ' overwrite it. For Access, To Be Created only arises when the file is missing,
                ' and then the check below does not run.
                strLibraryStatus = "Unknown"
                'Validation: Library
                'No location specified or if specified then it doesn't exist and no path, 
                If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                    strLibraryStatus = "[Unspecified]"
                ElseIf (Not File.Exists(txtLibrary.Text)) Then
                    'it doesn't exist and no path specified --- if no path specified then ??? would need to be created
                    If txtLibrary.Text.Length = 0 Then
                        strLibraryStatus = "[Unspecified]"
                    Else
                        strLibraryStatus = "To Be Created"
                    End If
                End If

                'if the LibraryStatusCheck is enabled AND the library exists then check to see if the inspection already exists
                If mbLibraryStatusCheck Then
                    Dim bContinue As Boolean = False
                    If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                        If Not String.IsNullOrEmpty(txtLibrary.Text) Then
                            ' The library is reopened when it is closed, or when the open
                            ' connection string no longer contains the library text, compared
                            ' without regard to case.
                            If gconLibraryADO Is Nothing OrElse gconLibraryADO.State = ConnectionState.Closed Then
                                LibraryConnectionOpenADO(txtLibrary.Text, My.Settings.LibraryType)
                            ElseIf gconLibraryADO.ConnectionString.ToUpper.IndexOf(txtLibrary.Text.ToUpper) < 0 Then
                                LibraryConnectionOpenADO(txtLibrary.Text, My.Settings.LibraryType)
                            End If

                            bContinue = True
                        End If
                    Else
                        If txtLibrary.Text.Length > 0 AndAlso File.Exists(txtLibrary.Text) Then
                            If gconLibraryADO Is Nothing OrElse gconLibraryADO.State = ConnectionState.Closed Then
                                LibraryConnectionOpenADO(txtLibrary.Text)
                            ElseIf gconLibraryADO.ConnectionString.ToUpper.IndexOf(txtLibrary.Text.ToUpper) < 0 Then
                                LibraryConnectionOpenADO(txtLibrary.Text)
                            End If

                            bContinue = True
                        End If
                    End If

                    If bContinue Then
                        ' LibraryConnectionOpenADO can leave the connection closed, so the state
                        ' is checked again before any compare.
                        If Not gconLibraryADO Is Nothing AndAlso gconLibraryADO.State = ConnectionState.Open Then
                            'Open the build ADO recordsets
                            Dim strTables() As String
                            Dim strFields() As String
                            Dim strTypeNames() As String
                            Dim i As Integer
                            Dim objStrings As System.Collections.Specialized.StringCollection

                            Try
                                conInspection = New Connection
                                With conInspection
                                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                                    .ConnectionString = "Data Source=""" & objLI.Name & """"
                                    ' The inspection database is opened read-only, because it is
                                    ' only read to count records and look for duplicates.
                                    .Mode = ConnectModeEnum.adModeRead
                                    .Properties("Jet OLEDB:Database Password").Value = "<database-password>"
                                End With
                                'Open a connection.
                                conInspection.Open()
                            Catch excp As Exception
                                NETLog.LogFlow("" & objLI.Name & " could not be opened" & vbCrLf & excp.ToString, NETLog.enuCommonEvent.ceNA, 0)
                            End Try

                            ' When the inspection database could not be opened, the library compare
                            ' is skipped and the library status keeps its earlier value.
                            If conInspection.State = ADODB.ObjectStateEnum.adStateOpen Then
                                'For each Table, get the data and compare to the library to assign a status
                                objRs_Library = New ADOR.Recordset

                                'set the search information
                                strTables = New String() {"SELECT * FROM Runs", "SELECT * FROM Manholes", "SELECT * FROM Connections"}
                                strFields = New String() {"RunID", "MHID", "ConnectionID"}
                                strTypeNames = New String() {"Mainline", "Manhole", "Lateral"}
                                i = 0
                                objStrings = New System.Collections.Specialized.StringCollection

                                'series of table queries which will reflect the inspection structure
                                For i = strTables.GetLowerBound(0) To strTables.GetUpperBound(0)
                                    Try
                                        'set the gloval loop collections of key stirng values to check
                                        'set the counters for each insp type to display in the status
                                        ' A static cursor is used so that RecordCount holds the
                                        ' real row count for the per-type totals.
                                        objRs_Library.Open(strTables(i), conInspection, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                                        Select Case i
                                            Case 0 'mainlines
                                                intMainlineCount = objRs_Library.RecordCount
                                                objStrings = KeyFieldsGet(General.InspectionType.Mainline)
                                            Case 1 'manholes
                                                intManholeCount = objRs_Library.RecordCount
                                                objStrings = KeyFieldsGet(General.InspectionType.Manhole)
                                            Case 2 'laterals
                                                intLateralCount = objRs_Library.RecordCount
                                                objStrings = KeyFieldsGet(General.InspectionType.Lateral)
                                        End Select
                                    Catch excp As Exception
                                        NETLog.LogFlow("" & objLI.Name & " of type " & strTypeNames(i) & " could not be opened" & vbCrLf & excp.ToString, NETLog.enuCommonEvent.ceNA, 0)
                                    End Try

                                    'if the recordset was opened, then compare its data to the library to see if it exists
                                    If objRs_Library.State = ADOR.ObjectStateEnum.adStateOpen Then
                                        Do While objRs_Library.EOF = False
                                            ' Each record sets the status, so a mix of found and
                                            ' missing records ends as Partial, and Partial never
                                            ' reverts. Example: found, found, missing gives Added,
                                            ' Added, Partial. If every table is empty, the status
                                            ' keeps its value from before this check.
                                            If DuplicateFound(objRs_Library, objStrings, strTables(i), strFields(i), 0) Then
                                                If strLibraryStatus = "New" Or strLibraryStatus = "Partial" Then
                                                    strLibraryStatus = "Partial"
                                                Else
                                                    strLibraryStatus = "Added"
                                                End If
                                                pnlStatus.Text = "Inspection found in Library: [" & strInspectionFolder & "]"
                                            Else
                                                'no matches were found in the library so this is either a new library or maybe partial
                                                pnlStatus.Text = "Inspection DOES NOT exist in the Library: [" & strInspectionFolder & "]"
                                                If strLibraryStatus = "Added" Or strLibraryStatus = "Partial" Then
                                                    strLibraryStatus = "Partial"
                                                Else
                                                    strLibraryStatus = "New"
                                                End If
                                            End If
                                            objRs_Library.MoveNext()
                                        Loop
                                        ' The same recordset object is reused for the next table,
                                        ' so it has to be closed before the next Open.
                                        objRs_Library.Close()
                                    End If

                                Next i

                                conInspection.Close()
                            End If

                            conInspection = Nothing
                        End If
                    End If
                End If
                'put the library status on the panel
                objLI.SubItems("LibraryStatus").Text = strLibraryStatus

                'transfer Items on the basis of the library only (the status could still prevent the transfer)
                If strLibraryStatus = "New" Or strLibraryStatus = "To Be Created" Then
                    ' These counters are module-level and are never reset here, so they add up
                    ' across every refresh. Partial is counted in neither.
                    mlngNewInspections = mlngNewInspections + 1
                End If
                ' The status set here replaces any earlier transfer status, including Previously
                ' Copied and Path too Long.
                If strLibraryStatus = "Added" Then
                    strTransferStatus = "Will Not Transfer (In Library)"
                    mlngInspectionsInLibrary = mlngInspectionsInLibrary + 1
                End If

                'if the item tranfser status has not been determined by this point then it should be OK to transfer
                '"Ready To Transfer"
                If strTransferStatus = "" Then
                    ' Only a plain Archived result depends on TransferBehavior. Not Archived and
                    ' Archived [Other] go straight to Ready To Transfer.
                    If strArchiveStatus = "Archived" Then
                        Select Case CType(My.Settings.TransferBehavior, General.TransferBehavior)
                            ' ProcessList only transfers items whose status starts with "Ready To
                            ' Transfer", so every transferable wording must keep that prefix.
                            Case General.TransferBehavior.Ask : strTransferStatus = "Ready To Transfer (Prompt to Overwrite)"
                            Case General.TransferBehavior.Overwrite : strTransferStatus = "Ready To Transfer (Overwrite)"
                            Case Else : strTransferStatus = "Will Not Transfer (In Archive)"
                        End Select
                    Else
                        strTransferStatus = "Ready To Transfer"
                    End If
                End If

                ' When transfer is disabled, the age, archive and transfer columns keep whatever
                ' they held before.
                If Not mbTransferDisabled Then
                    objLI.SubItems("TransferStatus").Text = strTransferStatus
                End If

                'Icon Color Coding -- Staging Table
                'no status has been detected 
                If strLibraryStatus = "Unknown" Or strLibraryStatus = "[Unspecified]" Then
                    strIconNameStaging = "GrayPipe"
                    strIconNameMH = "GrayMH"
                End If

                'already in library you can ignore whether archived or not
                If strLibraryStatus = "Added" And (strArchiveStatus = "Archived" Or strArchiveStatus = "Archived [Other]") Then
                    strIconNameStaging = "GreenPipe"
                    strIconNameMH = "GreenMH"
                End If

                If (strLibraryStatus = "New" Or strLibraryStatus = "To Be Created") And (strArchiveStatus = "Not Archived" Or mbTransferDisabled) Then
                    strIconNameStaging = "BluePipe"
                    strIconNameMH = "BlueMH"
                End If
                'only on datasync
                If (Not mbTransferDisabled) Then
                    If strLibraryStatus = "Added" And strArchiveStatus = "Not Archived" Then
                        strIconNameStaging = "RedPipe"
                        strIconNameMH = "RedMH"
                    End If
                    If (strLibraryStatus = "New" Or strLibraryStatus = "To Be Created") And (strArchiveStatus = "Archived" Or strArchiveStatus = "Archived [Other]") Then
                        strIconNameStaging = "RedPipe"
                        strIconNameMH = "RedMH"
                    End If

                    If strTransferStatus = "Will Not Transfer (Path too Long)" Then
                        strIconNameStaging = "RedPipe"
                        strIconNameMH = "RedMH"
                    End If
                End If

                'set the icon
                If intManholeCount > 0 And intMainlineCount = 0 Then
                    objLI.ImageKey = strIconNameMH
                Else
                    objLI.ImageKey = strIconNameStaging
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
        Finally
            ' This cleanup also runs after an error, so the recordset and connection are closed
            ' and the in-progress flag is cleared.
            If Not objRs_Library Is Nothing AndAlso objRs_Library.State = ADOR.ObjectStateEnum.adStateOpen Then objRs_Library.Close()
            objRs_Library = Nothing
            If Not conInspection Is Nothing AndAlso conInspection.State = ADODB.ObjectStateEnum.adStateOpen Then conInspection.Close()
            conInspection = Nothing
            mbInProcess_ItemStatusRefresh = False
        End Try

    End Sub

#End Region
#Region "DATA PROCESSING FUNCTIONS/TASKS"


    ''' <summary>Routine to match the collection of staging paths to a file that keeps the list populated.  Used to archive the media instead of writing to the registry.</summary>
    ''' <remarks></remarks>
    Private Sub PathFileSync()
        Dim PathListfile As StreamWriter
        Try
            ' CreateText needs the folder to exist, so a missing folder is created first.
            If File.Exists(mstrStagingPathList) = False Then
                Dim PathFolder As String
                PathFolder = Path.GetDirectoryName(mstrStagingPathList)
                If Directory.Exists(PathFolder) = False Then
                    Directory.CreateDirectory(PathFolder)
                End If
                PathListfile = File.CreateText(mstrStagingPathList)
            Else
                ' Passing False for append rewrites the whole file, so the file always matches the
                ' current list.
                PathListfile = My.Computer.FileSystem.OpenTextFileWriter(mstrStagingPathList, False)
            End If
            For Each LVI As ListViewItem In lvwStagingPaths.Items
                ' Each line holds the path and its checked state joined by a bar, for example
                ' C:\Staging|True.
                PathListfile.WriteLine(LVI.Text & "|" & CStr(LVI.Checked))
            Next
            PathListfile.Close()
        Catch ex As Exception
            NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
        End Try
    End Sub

    ''' <summary>Routine to create a consistent date time format for display as an age </summary>
    ''' <param name="Created">The Create time of an Inspection folder</param>
    ''' <returns>A String value of the difference in String format</returns>
    ''' <remarks>If an error occurs the result is blank.</remarks>
    Private Function AgeFormat(ByVal Created As Date) As String
        Dim strAge As String
        Try

            Dim lngAge As Long
            Dim lngHours As Long

            ' DateDiff counts hour boundaries crossed. Example: 50 hours gives 2 days with 2 hours
            ' left over, shown as "2 days, 2 hours".
            lngHours = DateDiff(DateInterval.Hour, Created, Now)
            ' Int rounds the day count down, so 47 hours is 1 day and 23 hours.
            lngAge = Int(lngHours / 24)
            lngHours = lngHours - (lngAge * 24)
            Select Case True
                Case lngAge = 0
                    strAge = CStr(lngHours) & " hours"
                Case lngAge = 1
                    strAge = "1 day, " & CStr(lngHours) & " hours"
                ' Past the DeleteAfter number of days the hours are dropped. With DeleteAfter at
                ' 7, 200 hours shows as "8 days".
                Case lngAge > My.Settings.DeleteAfter
                    strAge = CStr(lngAge) & " days"
                Case Else
                    strAge = CStr(lngAge) & " days, " & CStr(lngHours) & " hours"
            End Select
            AgeFormat = strAge
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
            ' On error the age is blank, and the age column shows nothing.
            AgeFormat = ""
        End Try
    End Function

    ''' <summary>Main processing routine that handles multiple other processes</summary>
    ''' <param name="SelectedOnly">Boolean flag for Selected Itemsonly</param>
    ''' <remarks></remarks>
    Private Sub ProcessList(ByVal SelectedOnly As Boolean)
        Dim bContinue As Boolean = False    'State Flag
        Dim lvwItem As ListViewItem = Nothing
        Dim strLibrary As String            'temp field

        Try
            ' Only an Access library is created from staging data when its file is missing. A SQL
            ' Server library is used as it is.
            If My.Settings.LibraryType <> Globals.DatabaseType.SQLServerType Then
                'Access
                'if the library does not exist, then check the status of the library and make one if necessary
                strLibrary = ""
                If Not File.Exists(txtLibrary.Text) Then
                    NETLog.LogFlow("Specified Library does not exist; Create from Source Data", NETLog.enuCommonEvent.ceNA, 0)
                    strLibrary = MakeLibraryFromStaging(SelectedOnly)
                Else
                    strLibrary = txtLibrary.Text
                End If
            End If

            mlngInspectionsProcessed = 0
            NETLog.LogCustom("Transfer Process Started." & vbCrLf, 0)
            mlngInpectionsAdded = 0
            mbIncompatibleTemplates = False

            'Use the foor loop to vontrol the process (there were other options. . .)
            If SelectedOnly = True Then
                Dim intCount As Integer = 0
                Dim i As Integer

                ' ListView members are read through Invoke when this runs off the UI thread, as it
                ' does under the background worker.
                If Me.InvokeRequired Then
                    Me.Invoke(New Action(Sub()
                                             intCount = lvwInspections.SelectedItems.Count
                                         End Sub))
                Else
                    intCount = lvwInspections.SelectedItems.Count
                End If


                ' The item count is taken once before the loop. Items are then fetched by index on
                ' each pass.
                For i = 0 To intCount - 1

                    'test the cancel request
                    If wrkProcess.CancellationPending Then
                        Exit For
                    End If

                    'get the listview item
                    If Me.InvokeRequired Then
                        Me.Invoke(New Action(Sub()
                                                 lvwItem = lvwInspections.SelectedItems(i)
                                             End Sub))
                    Else
                        lvwItem = lvwInspections.SelectedItems(i)
                    End If

                    'determine if the source file exists and if it does then process the item
                    'If TestDataSync() is false then the file will exist, but the status can hold the transfer of the item
                    If mbTransferDisabled Then
                        bContinue = File.Exists(lvwItem.Name)
                    Else
                        ' Both conditions are always evaluated because And does not short-circuit.
                        ' A missing file alone is enough to block the item.
                        bContinue = File.Exists(lvwItem.Name) And lvwItem.SubItems("TransferStatus").Text.StartsWith("Ready To Transfer")
                    End If

                    ' When mbIncompatibleTemplates is set, every item is skipped, but the loop
                    ' still runs through to the end.
                    If bContinue And Not mbIncompatibleTemplates Then
                        ProcessItem(lvwItem)
                    End If
                Next
            Else
                Dim intCount As Integer = 0
                Dim i As Integer
                If Me.InvokeRequired Then
                    Me.Invoke(New Action(Sub()
                                             intCount = lvwInspections.Items.Count
                                         End Sub))
                Else
                    intCount = lvwInspections.Items.Count
                End If

                For i = 0 To intCount - 1

                    If wrkProcess.CancellationPending Then
                        Exit For
                    End If
                    If mbAbort Then
                        Exit For
                    End If

                    If Me.InvokeRequired Then
                        Me.Invoke(New Action(Sub()
                                                 lvwItem = lvwInspections.Items(i)
                                             End Sub))
                    Else
                        lvwItem = lvwInspections.Items(i)
                    End If

                    'in list we don't have a selected property we need to just read the text and icon property
                    'as tha icon color is what indicates that it is within the listview
                    'hence use the Listview.Items

                    'determine what type of item it is and process it as well (return something)
                    'If TestDataSync() is false then the file will exist, but the status can hold the transfer of the item
                    If mbTransferDisabled Then
                        bContinue = File.Exists(lvwItem.Name)
                    Else
                        bContinue = File.Exists(lvwItem.Name) And lvwItem.SubItems("TransferStatus").Text.StartsWith("Ready To Transfer")
                    End If

                    If bContinue And Not mbIncompatibleTemplates Then
                        ProcessItem(lvwItem)
                    End If

                Next
            End If

            'Leave the scope
            Trace.Unindent()

            'Close the library - we were done with it sooner but this is the last resort
            If Not gconLibraryADO Is Nothing AndAlso gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen Then
                gconLibraryADO.Close()
                NETLog.LogFlow("Closed ADO Connection to LorriLia Library [" & txtLibrary.Text & "]", NETLog.enuCommonEvent.ceNA, 0)
            End If
            gconLibraryADO = Nothing

            If wrkProcess.CancellationPending Then
                NETLog.LogCustom("Transfer Process Cancelled by user." & vbCrLf, 0)
            Else
                NETLog.LogCustom("Transfer Process Completed." & vbCrLf, 0)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
        Finally
            ' The trace is flushed even when the transfer stops on an error.
            Trace.Flush()
        End Try
    End Sub

#End Region
#Region "STRINGCOLL FUNCTIONS"
    ''' <summary>Reads the video naming filter for an inspection type and collects the field names it uses</summary>
    ''' <param name="InspType">Inspection Type constant</param>
    ''' <param name="ConnectionString">Connection String in OLEDB Format and in Terms recognizable in ADO</param>
    ''' <returns>A String Collection which can be used by other routines in determining duplicates</returns>
    ''' <remarks></remarks>
    Private Function NamingConventionFields(ByVal InspType As General.InspectionType, ByVal ConnectionString As String, ByVal Type As Globals.DatabaseType) As System.Collections.Specialized.StringCollection
        Dim strFilter As String = ""
        Dim strValue As String
        Dim strTemp As String = ""
        Dim intCounter As Integer
        Dim blnConcatenate As Boolean

        Dim objStrings As New System.Collections.Specialized.StringCollection

        Dim objConn As ADODB.Connection
        Dim objRS As ADOR.Recordset

        ' With an empty connection string, or a connection that does not open, the collection
        ' comes back empty.
        If Not String.IsNullOrEmpty(ConnectionString) Then
            Dim strSQL As String

            objConn = General.ConnectionServerADO(ConnectionString)
            If objConn.State = ADODB.ObjectStateEnum.adStateOpen Then
                objRS = New ADOR.Recordset

                ' MHRun reads no filter and returns an empty collection.
                If InspType <> General.InspectionType.MHRun Then
                    Select Case InspType
                        Case General.InspectionType.Manhole
                            strSQL = "SELECT VariableValue FROM Variables " & _
                                "WHERE VariableName = 'MH MPEG Filter'"
                        Case General.InspectionType.Lateral
                            strSQL = "SELECT VariableValue FROM Variables " & _
                                "WHERE VariableName = 'Lateral MPEG Filter'"
                        Case Else
                            strSQL = "SELECT VariableValue FROM Variables " & _
                                "WHERE VariableName = 'MPEG Filter'"
                    End Select

                    'try to open the recordset
                    Try
                        objRS.Open(strSQL, objConn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                        ' The filter is used only when exactly one row matches. Zero or several
                        ' rows leave it empty, which gives an empty collection.
                        If objRS.RecordCount = 1 Then
                            strFilter = objRS.Fields("VariableValue").Value.ToString
                        End If
                        objRS.Close()
                    Catch excp As Exception
                        MessageBox.Show(excp.ToString)
                    End Try

                    'analyze the string to check for the fields and compose the value needed for inspection change data
                    'per the preference filter
                    'walk the characters until the next {, at whichi point collect all the text until the next }
                    'String function
                    For intCounter = 1 To Len(strFilter)
                        strValue = Mid(strFilter, intCounter, 1)
                        Select Case strValue
                            Case "{"        'start a field value
                                blnConcatenate = True
                            Case "}"        'stop a field value
                                blnConcatenate = False
                                'add the last string value to the collection
                                objStrings.Add(strTemp)
                                'reset the field value
                                strTemp = ""
                            Case Else
                                If blnConcatenate Then
                                    strTemp = strTemp & strValue
                                End If
                        End Select
                    Next

                End If  'MHRun

                objConn.Close()
            End If

            objConn = Nothing
        End If

        Return objStrings

    End Function
#End Region

End Class
End Namespace
