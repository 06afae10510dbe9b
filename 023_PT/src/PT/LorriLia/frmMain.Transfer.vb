Imports System.IO
Imports ADODB
Imports JRO

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mstrInspectionName As String
    Private mstrInspectionFolder As String
    Private mstrInspectionAddError As String

    Private Sub ProcessItem(objLI As ListViewItem)
        Dim blnSuccess As Boolean 'whether it's okay to update the database library with this inspection

        Dim objInspDir As DirectoryInfo = Nothing 'to contain the directory info for this PTD folder
        Dim aryInspFiles() As FileInfo 'array of FileInfo objects of all PTD data files in above directory, for validating whether the FileInfo is actually an inspection directory
        Dim lngFolderAge As Long 'counter of the folder age; used to determine to clean up the folder
        Dim strArchiveDir As String = "" 'this variable is set from the actual archive directory
        Dim strPTDirectory As String
        Dim strCopyLog As String = "" 'the path to the copy log that's tracked and saved in the receiving directory
        Dim enuTransferBehavior As General.TransferBehavior 'to allow one to disable the transfer of files
        Dim strInspectionDir As String = "" 'the archive home for this particular uploaded inspection

        enuTransferBehavior = My.Settings.TransferBehavior
        strPTDirectory = ""
        lngFolderAge = 0
        Dim lngDaysToDelete As Long = My.Settings.DeleteAfter

        mstrInspectionFolder = Path.GetDirectoryName(objLI.Name)
        objInspDir = New DirectoryInfo(mstrInspectionFolder)
        strCopyLog = My.Computer.FileSystem.CombinePath(mstrInspectionFolder, "CopyLog.txt")
        ' This counts every item attempted, including skipped and failed ones.
        mlngInspectionsProcessed += 1

        NETLog.LogCustom("Processing " & objLI.Name & "…", 0)

        mstrInspectionName = objInspDir.Name

        If txtArchiveDir.Text.Length > 0 Then
            'it is set, use that entry
            strArchiveDir = txtArchiveDir.Text
        Else
            ' For a SQL Server library there is no fallback, so the archive path stays empty and
            ' the item is not copied.
            If My.Settings.LibraryType = Globals.DatabaseType.AccessFileType Then
                strArchiveDir = Path.GetDirectoryName(txtLibrary.Text)
            End If
        End If

        If Not String.IsNullOrEmpty(strArchiveDir) Then 'only chance to set it; if it's empty still then, nothing more you can do to set it
            'this places the directory in the expected sub-dir of the archive
            strInspectionDir = Path.Combine(strArchiveDir, objInspDir.Name)
        End If

        Dim uiOutGoing As FileIO.UIOption
        Dim uioeException As UnauthorizedAccessException
        Dim uioeCanceled As OperationCanceledException
        Dim e As Exception

        If mbTransferDisabled Then
            ' With transfer disabled nothing is copied; only items not yet marked "Added" go on to
            ' library registration.
            blnSuccess = objLI.SubItems("LibraryStatus").Text <> "Added"
        ElseIf String.IsNullOrEmpty(strInspectionDir) Then
            blnSuccess = False
            NETLog.LogFlow("No achive directory specified", NETLog.enuCommonEvent.ceNA, 0)
        Else
            If enuTransferBehavior = General.TransferBehavior.Overwrite Then
                uiOutGoing = FileIO.UIOption.OnlyErrorDialogs
            Else
                uiOutGoing = FileIO.UIOption.AllDialogs
            End If

            ' With Leave and an existing destination, nothing is copied and no copy log is
            ' written. blnSuccess stays False, so the library is not updated.
            If Directory.Exists(strInspectionDir) And enuTransferBehavior = General.TransferBehavior.Leave Then
                NETLog.LogCustom("Directory " & objInspDir.Name & " already exists at the targeted destination.", 0)
            Else
                Try
                    ' The log is written into the staging folder before the copy so that it
                    ' travels with it into the archive. It is deleted again if the copy fails or
                    ' is canceled. Only UnauthorizedAccessException is caught here; other write
                    ' errors propagate.
                    Using swrCopyLog As New StreamWriter(strCopyLog)
                        swrCopyLog.WriteLine("      Inspection: " & objInspDir.Name)
                        swrCopyLog.WriteLine("        Uploaded: " & Now.Date & " at " & Format(Now, "Medium Time"))
                        swrCopyLog.WriteLine("Archive Location: " & strArchiveDir)
                        swrCopyLog.Close()
                    End Using
                Catch uioeException
                    NETLog.LogFlow(uioeException.Message, NETLog.enuCommonEvent.ceNA, 0)
                End Try

                ' A folder counts as an inspection only if it directly holds at least one .ptd
                ' file.
                aryInspFiles = objInspDir.GetFiles("*.ptd")

                If aryInspFiles.Length > 0 Then
                    wrkProcess.ReportProgress(-1, "Copying LorriLia Inspection " & objInspDir.Name & "…")
                    Try
                        ' AllDialogs lets the user confirm or cancel overwrites, and a cancel
                        ' arrives as OperationCanceledException. OnlyErrorDialogs replaces
                        ' existing files without asking.
                        My.Computer.FileSystem.CopyDirectory(mstrInspectionFolder, strInspectionDir, uiOutGoing)
                        NETLog.LogCustom("Copied Inspection " & objInspDir.Name & " to " & strArchiveDir & ".", 0)
                        blnSuccess = True
                        ' From here on the field names the archive copy rather than the staging
                        ' folder.
                        mstrInspectionFolder = strInspectionDir
                    Catch uioeCanceled
                        File.Delete(strCopyLog)
                        blnSuccess = False
                    Catch e
                        File.Delete(strCopyLog)
                        blnSuccess = False
                        NETLog.LogFlow(e.Message, NETLog.enuCommonEvent.ceNA, 0)
                    End Try
                Else
                    NETLog.LogCustom(objInspDir.Name & " is not a LorriLia Inspection folder.", 0)
                End If

                aryInspFiles = Nothing
            End If
        End If

        If blnSuccess Then
            ' A copy is checked against the archive it went to, the library's folder when the box
            ' is empty.
            If Directory.Exists(If(mbTransferDisabled, txtArchiveDir.Text, strArchiveDir)) Then
                Dim blnLibraryCheck As Boolean = False
                If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                    'that's the ConnString and we just need to check for something in it
                    If Not String.IsNullOrEmpty(txtLibrary.Text) Then
                        blnLibraryCheck = True
                    End If
                Else
                    'we know that it's an Access file
                    If File.Exists(txtLibrary.Text) Then
                        blnLibraryCheck = True
                    End If
                End If

                If blnLibraryCheck Then
                    ' The path registered comes from the list item's column, not from
                    ' strInspectionDir.
                    strPTDirectory = objLI.SubItems("DestinationDBPath").Text
                    AddToLibraryADO(strPTDirectory, txtLibrary.Text, My.Settings.LibraryType)

                    If Not objLI.SubItems("Warnings").Text = mstrInspectionAddError Then
                        ' This method runs on the background worker, so list item changes are
                        ' marshalled to the UI thread.
                        If Me.InvokeRequired Then
                            Me.Invoke(New Action(Sub()
                                                     objLI.SubItems("Warnings").Text = mstrInspectionAddError
                                                     objLI.SubItems("Warnings").ForeColor = Color.Maroon
                                                 End Sub))
                        Else
                            objLI.SubItems("Warnings").Text = mstrInspectionAddError
                            objLI.SubItems("Warnings").ForeColor = Color.Maroon
                        End If
                    End If
                End If
            End If
        End If

        'delete folders older than the configured number of days
        lngFolderAge = Int(DateDiff(DateInterval.Day, objInspDir.CreationTime, Now)) 'objInspDir.LastAccessTime resets every time it's looked at, by the way

        ' Age is whole days since the staging folder was created, and the test is strict: with
        ' DeleteAfter = 7, a 7-day-old folder is kept and an 8-day-old one is deleted. This runs
        ' only when the copy succeeded, and it deletes the staging folder, not the archive copy.
        If My.Settings.AutoDelete And Not mbTransferDisabled And blnSuccess Then
            If lngFolderAge > lngDaysToDelete Then
                NETLog.LogCustom("Preparing to delete directory " & objInspDir.Name & " because it is older than " & lngDaysToDelete & " days; ensuring all folder contents are writable.", 0)
                Dim objInspFile As FileInfo = Nothing
                ' Delete(True) fails on read-only files, so the flag is cleared first. Only files
                ' directly in the folder are cleared; files in subfolders keep their attributes.
                For Each objInspFile In objInspDir.GetFiles()
                    objInspFile.Attributes = objInspFile.Attributes And Not FileAttributes.ReadOnly
                Next

                NETLog.LogCustom("Attempting to delete directory " & objInspDir.Name & " because it is older than " & lngDaysToDelete & " days.", 0)
                objInspDir.Delete(True)
                NETLog.LogCustom("Directory " & objInspDir.Name & " is older than " & lngDaysToDelete & " days and has been deleted.", 0)
            Else
                ' Worked example: 3 days old with DeleteAfter = 7 logs "will be deleted in 4
                ' days".
                NETLog.LogCustom("Inspection " & objInspDir.Name & " is currently " & lngFolderAge & " day(s) old and will be deleted in " & lngDaysToDelete - lngFolderAge & " days.", 0)
            End If
        ElseIf Not File.Exists(objLI.Name) Then
            NETLog.LogCustom(objLI.Name & " does not exist.  Skipping.", 0)
        End If

        If Me.InvokeRequired Then
            Me.Invoke(New Action(Sub()
                                     ItemStatusRefresh(objLI)
                                     TransferPGBIncrement()
                                 End Sub))
        Else
            ItemStatusRefresh(objLI)
            TransferPGBIncrement()
        End If
    End Sub

    Private Sub PTDClear(strPath As String)
        Try
            If lvwStagingPaths.CheckedItems.Count = 0 Then
                lvwInspections.Items.Clear()
            Else
                'this allows staging individual folders
                Cursor.Current = Cursors.WaitCursor 'it takes a moment to load, let's be sure the person knows it's working
                ' A copy is walked: Mono's Items is the live list, so a removal would skip the next item.
                For Each lvwInspection As ListViewItem In lvwInspections.Items.Cast(Of ListViewItem).ToArray()
                    ' The path is matched as a folder, so "C:\Stage" leaves items under "C:\Stage2".
                    If lvwInspection.Name.StartsWith(strPath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar) Then
                        lvwInspection.Remove()
                    End If
                Next
                Cursor.Current = Cursors.Default
            End If
            pnlStatus.Text = ""
            pnlStatus.Image = Nothing
            pnlInspCount.Text = lvwInspections.Items.Count & " inspections found"
            UIRefresh()
        Catch ex As Exception
        End Try
    End Sub

    'db related functions
    Public Function MakeLibraryFromStaging(ByVal SelectedOnly As Boolean) As String
        Dim blnProcessOkay As Boolean
        'form variables to avoid cross-threading exceptions
        Dim strTemplateLibrary As String = ""
        Dim strNewLibrary As String = ""

        Dim strOutput As String = ""

        ' Invoke waits for the delegate to finish, so blnProcessOkay is set before it is read
        ' below.
        Dim actMakeNewLibrary As Action = Sub()
                                        blnProcessOkay = MakeNewLibraryFromTemplate(SelectedOnly, strTemplateLibrary, strNewLibrary)
                                    End Sub

        'run on the UI thread
        If InvokeRequired = True Then
            Me.Invoke(actMakeNewLibrary)
        Else
            actMakeNewLibrary.Invoke()
        End If

        If blnProcessOkay Then
            Try
                ' Any existing file at the new library path is overwritten.
                File.Copy(strTemplateLibrary, strNewLibrary, True)
                Application.DoEvents()

                DataStrip(strNewLibrary) 'this code prepares it for the purge on the library-level
                Application.DoEvents()

                If Not txtLibrary.Text.Length = 0 Then
                    ' RenameFile takes only a name, so the library stays in its current folder and
                    ' takes the file name from txtLibrary.
                    My.Computer.FileSystem.RenameFile(strNewLibrary, Path.GetFileName(txtLibrary.Text))
                    strOutput = txtLibrary.Text
                    'tweak registry value
                    Try
                        Dim rkHKLM As Microsoft.Win32.RegistryKey
                        rkHKLM = My.Computer.Registry.LocalMachine
                        ' OpenSubKey returns Nothing if the key is missing, and writing under HKLM
                        ' needs write access. Either failure is only logged; the new library is
                        ' still returned.
                        rkHKLM = rkHKLM.OpenSubKey("SOFTWARE\VelviRix\LorriLia View", True)
                        rkHKLM.SetValue("NewLibraryFromLibraryAgent", txtLibrary.Text)
                        rkHKLM.Close()
                    Catch excRegistry As Exception
                        NETLog.LogFlow("Error Setting Registry Key: " & excRegistry.Message, NETLog.enuCommonEvent.ceNA, 0)
                    End Try

                Else
                    strOutput = strNewLibrary
                End If
            Catch e As Exception
                NETLog.LogFlow(e.Message, NETLog.enuCommonEvent.ceNA, 0)
            End Try
        End If
        Return strOutput
    End Function

    Private Sub DataStrip(ByVal strPTFile As String)
        Dim objADOCnn As ADODB.Connection = New ADODB.ConnectionClass
        Dim strSQL As String
        Dim e As Exception

        Try
            With objADOCnn
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .ConnectionString = "Data Source=" & strPTFile
                .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                .Properties("Jet OLEDB:Database Password").Value = "DB_PASSWORD_PLACEHOLDER"
                NETLog.LogFlow("Opening ADO Connection to [" & strPTFile & "] for purging.", NETLog.enuCommonEvent.ceNA, 0)
                .Open(ConnectionString:="", UserID:="", Password:="", Options:=-1)
                ' All eight deletes share one transaction. An exception before CommitTrans skips
                ' the commit and the compact.
                .BeginTrans()

                'remove the records from the detail tables
                strSQL = "DELETE FROM AdditionalData"
                .Execute(strSQL)
                strSQL = "DELETE FROM Attachments"
                .Execute(strSQL)
                strSQL = "DELETE FROM Details"
                .Execute(strSQL)
                strSQL = "DELETE FROM MHRuns"
                .Execute(strSQL)
                strSQL = "DELETE FROM Manholes"
                .Execute(strSQL)
                strSQL = "DELETE FROM RunsConns"
                .Execute(strSQL)
                strSQL = "DELETE FROM Connections"
                .Execute(strSQL)
                strSQL = "DELETE FROM Runs"
                .Execute(strSQL)

                .CommitTrans()
            End With 'objADOCnn

            objADOCnn.Close()
            objADOCnn = Nothing

            NETLog.LogFlow("Inspection data purged.", NETLog.enuCommonEvent.ceNA, 0)

            'compact the purged file
            DatabaseCompact(strPTFile)
        Catch e
            NETLog.LogFlow(e.Message, NETLog.enuCommonEvent.ceNA, 0)
            ' Passed on, so that the caller does not take the unstripped copy as the library.
            Throw
        End Try

    End Sub

    Public Function DatabaseCompact(strFileLocation As String) As Boolean
        Dim objEngine As JetEngine
        Dim strNewPath As String
        Dim strConnIn As String
        Dim strConnOut As String

        Try
            objEngine = New JRO.JetEngine
            strConnIn = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strFileLocation & "; Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"
            ' The temporary target is the path with "compact" appended, e.g. "lib.mdb" becomes
            ' "lib.mdbcompact". A leftover file is removed first because CompactDatabase will not
            ' write over an existing file.
            strNewPath = strFileLocation & "compact"
            If File.Exists(strNewPath) Then File.Delete(strNewPath)
            strConnOut = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strNewPath & "; Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"
            objEngine.CompactDatabase(strConnIn, strConnOut)

            ' The original is deleted only once the compacted copy exists. On any exception the
            ' function returns False.
            If File.Exists(strNewPath) Then File.Delete(strFileLocation)

            File.Move(strNewPath, strFileLocation)
            DatabaseCompact = True
        Catch ex As Exception
            NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
        End Try

        objEngine = Nothing

    End Function

    'end db functions

    'string manipulation functions
    Private Function MPEGPathSurplusFix(ByVal value As String) As String
        Dim strOutput As String
        Dim ipos As Integer
        Dim temp As String

        'Checking for Inspector or Report copy that adds some other nomenclature at the end of a dummy string
        ipos = value.IndexOf(Chr(0))
        ' When there is no null character, or it is the first character, the whole value is used.
        If ipos > 0 Then
            'take just the first part of the value, delimited by a null character
            temp = value.Substring(0, ipos - 1)
        Else
            temp = value
        End If

        Try
            ' For "C:\video\run1.mpg" this gives "run1". Characters not allowed in a path make it
            ' throw, which yields "".
            strOutput = Path.GetFileNameWithoutExtension(temp)
        Catch ex As Exception
            strOutput = ""
        End Try

        Return strOutput
    End Function
    'end filename fix functions
End Class
End Namespace
