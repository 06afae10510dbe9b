' Generates still images for inspection detail records from a panoramic video view and records
' them as rows in the Attachments table of an OLE DB (Jet) database. It also holds helpers for the
' same form: relative path building, a guarded upgrade of older standard-enabled databases with a
' backup copy, a save prompt driven by the form's pending-change flags, rewriting and writing INI
' files for an external viewer, and building video file names from templates. CreateAttachments
' asks GetAttachmentFilter for each image name. GetVideoFilter passes its results through
' RemoveInvaildCharacters. Each database routine opens its own connection and releases everything
' in its Finally block, so no connection outlives a call.
Imports Microsoft.VisualBasic.Compatibility

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

    Private at As Boolean
    Private be As Boolean

    ''' <summary>
    ''' Reads the chosen Details rows, loads their attachments, renders one image per detail through
    ''' objPanoramo, and writes all attachment changes back in a single Update at the end. It
    ''' returns True when the update succeeds and also when no detail matches. It returns False on
    ''' bad input, an unusable query result or any exception. Overwrite only matters when a detail's
    ''' first attachment already points at an existing file: that file is deleted and the same row
    ''' is refilled.
    ''' </summary>
    Private Function CreateAttachments(ByVal DBPath As String, ByVal DetailIDs As List(Of Integer), ByVal objPanoramo As PT.Video.PTPanoView, Optional ByVal Overwrite As Boolean = False) As Boolean
        Dim CANDConnection As OleDb.OleDbConnection = Nothing

        Dim CANDDataAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim CANDDataCommand As OleDb.OleDbCommand = Nothing
        Dim CANDDataCommandBuilder As OleDb.OleDbCommandBuilder = Nothing
        Dim CANDDataTable As DataTable = Nothing
        Dim AttachmentDT As DataTable = Nothing

        Dim DetailViews As DataView
        Dim DetailIDList As List(Of Integer) = Nothing

        Try
            ' The database file must exist before a connection is attempted; a missing path
            ' returns False without any message.
            If String.IsNullOrEmpty(DBPath) = True Then
                Return False
            ElseIf System.IO.File.Exists(DBPath) = False Then
                Return False
            End If
            If objPanoramo Is Nothing = True Then
                Return False
            Else
                ' The view must report readable data with a positive owner value, otherwise no
                ' frame could be rendered and the call stops here.
                If objPanoramo.ReadableAvailable = False Then Return False
                If objPanoramo.ReadableOwner <= 0 Then Return False
            End If

            ' A null list is treated like an empty one, which selects every detail in the table.
            If DetailIDs Is Nothing = True Then
                DetailIDs = New List(Of Integer)
            End If

            ' The data source is wrapped in quotes so paths containing spaces still parse inside
            ' the connection string.
            CANDConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & DBPath & """;Jet OLEDB:Database Password=DB_PASSWORD")
            CANDConnection.Open()

            'Build the command data adapter.
            If DetailIDs.Count <= 0 Then
                CANDDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM Details", CANDConnection)
            Else
                ' The IDs are integers, so the join yields only digits and commas, for example {3,
                ' 7} becomes "... WHERE DetailID IN (3,7)".
                CANDDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM Details WHERE DetailID IN (" & String.Join(",", DetailIDs.Select(Function(i) i.ToString).ToArray) & ")", CANDConnection)
            End If

            'Get the data table from the database.
            CANDDataTable = New DataTable
            CANDDataAdapter.Fill(CANDDataTable)
            ' A table with no columns means the select produced no usable schema, which is treated
            ' as failure rather than as no data.
            If (CANDDataTable Is Nothing = True) OrElse (CANDDataTable.Columns.Count <= 0) Then
                Return False
            End If
            If CANDDataTable.Rows.Count <= 0 Then
                Return True
            End If

            ' The attachment query uses the IDs actually found, so requested IDs that have no
            ' Details row are dropped here.
            DetailIDList = New List(Of Integer)
            For Each r As DataRow In CANDDataTable.Rows
                DetailIDList.Add(r("DetailID"))
            Next

            ' The same adapter is reused, so its SelectCommand is replaced. The command text is
            ' rewritten again before the command builder runs.
            CANDDataAdapter.SelectCommand = New OleDb.OleDbCommand("SELECT * FROM Attachments WHERE DetailID IN (" & String.Join(",", DetailIDList.Select(Function(i) i.ToString).ToArray) & ")", CANDConnection)
            AttachmentDT = New DataTable
            CANDDataAdapter.Fill(AttachmentDT)

            If (AttachmentDT Is Nothing = True) OrElse (AttachmentDT.Columns.Count <= 0) Then
                Return False
            End If

            For Each r As DataRow In CANDDataTable.Rows
                ' Each detail gets a view filtered to its own attachments, for example "DetailID =
                ' 12". AddNew on this view adds the new row to AttachmentDT itself.
                DetailViews = New DataView(AttachmentDT, "DetailID = " & r("DetailID"), "", DataViewRowState.CurrentRows)
                Try
                    Dim AttachmentRow As DataRowView = Nothing

                    ' The Filename test reads the detail's first attachment. When it is null,
                    ' AttachmentRow stays Nothing and a new attachment row is added further down,
                    ' even if one already exists.
                    If DetailViews.Count > 0 AndAlso Not IsDBNull(DetailViews(0)("Filename")) Then
                        AttachmentRow = DetailViews(0)
                        ' The stored image location resolves against the database folder. A rooted
                        ' FileLocation replaces it, and a relative one is appended. With the
                        ' database in C:\Data, FileLocation "Images" and Filename "a.bmp", the
                        ' check looks for C:\Data\Images\a.bmp.
                        Dim FileLocation As String = IO.Path.GetDirectoryName(DBPath)
                        Dim Filename As String = AttachmentRow("Filename")
                        If IsDBNull(AttachmentRow("FileLocation")) = False Then
                            If IO.Path.IsPathRooted(AttachmentRow("FileLocation")) Then
                                FileLocation = AttachmentRow("FileLocation")
                            Else
                                FileLocation = IO.Path.Combine(FileLocation, AttachmentRow("FileLocation"))
                            End If
                        End If
                        If IO.File.Exists(IO.Path.GetFullPath(IO.Path.Combine(FileLocation, Filename))) Then
                            If Overwrite = True Then
                                IO.File.Delete(IO.Path.GetFullPath(IO.Path.Combine(FileLocation, Filename)))
                            Else
                                ' Without Overwrite, an existing image leaves this detail
                                ' untouched. If the recorded file is missing, the same row is
                                ' reused and a new image is generated for it.
                                Continue For
                            End If
                        End If
                    End If

                    Dim Navstr As String = ""
                    ' With no saved frame string, the view is placed at the detail's footage with
                    ' angle and position reset to zero. Otherwise the stored navigation string
                    ' restores the exact view and is written back to the attachment unchanged. An
                    ' exception for any detail, such as a null Footage, reaches the outer Catch,
                    ' so the whole run ends before Update.
                    If IsDBNull(r("PanoramoFrame")) = True OrElse String.IsNullOrEmpty(r("PanoramoFrame").ToString) = True Then
                        objPanoramo.Location = CSng(r("Footage"))
                        objPanoramo.Angle = 0
                        objPanoramo.PositionDegrees = 0
                        objPanoramo.PositionHours = 0
                    Else
                        Navstr = r("PanoramoFrame").ToString
                        objPanoramo.ProcessNavigationString(Navstr)
                    End If

                    ' GetTempFileName creates an empty file. It is deleted so the existence test
                    ' after MakeBMP shows whether an image was really produced.
                    Dim tmpimage As String = IO.Path.GetTempFileName
                    If IO.File.Exists(tmpimage) Then
                        IO.File.Delete(tmpimage)
                    End If

                    objPanoramo.MakeBMP(tmpimage, False, True)

                    ' If no image appeared, the detail is skipped and its attachment row is not
                    ' changed.
                    If IO.File.Exists(tmpimage) = True Then
                        Dim NewFilename As String = ""
                        ' A positive ConnectionID picks the mainline name keyed by RunID, and a
                        ' positive MHID picks the manhole name keyed by MHID. Otherwise the
                        ' mainline name is used. For example, ConnectionID null with MHID 5 asks
                        ' for a manhole name with 5.
                        If IsDBNull(r("ConnectionID")) = False AndAlso r("ConnectionID") > 0 Then
                            NewFilename = GetAttachmentFilter(DBPath, InspectionType.Mainline, r("RunID"), r("DetailID"))
                        ElseIf IsDBNull(r("MHID")) = False AndAlso r("MHID") > 0 Then
                            NewFilename = GetAttachmentFilter(DBPath, InspectionType.Manhole, r("MHID"), r("DetailID"))
                        Else
                            NewFilename = GetAttachmentFilter(DBPath, InspectionType.Mainline, r("RunID"), r("DetailID"))
                        End If

                        ' An empty name means no file name could be built, so the detail gets no
                        ' attachment.
                        If String.IsNullOrEmpty(NewFilename) = True Then
                            Continue For
                        End If

                        ' The image is stored beside the database. File.Move throws if a file of
                        ' that name is already there, which ends the run through the outer Catch.
                        IO.File.Move(tmpimage, IO.Path.Combine(IO.Path.GetDirectoryName(DBPath), NewFilename))

                        If AttachmentRow Is Nothing Then
                            AttachmentRow = DetailViews.AddNew
                        End If

                        AttachmentRow("Filename") = NewFilename
                        AttachmentRow("Location") = r("Footage")
                        AttachmentRow("VideoFrameNumber") = 0
                        AttachmentRow("Description") = ""
                        AttachmentRow("DetailID") = r("DetailID")
                        AttachmentRow("RunID") = r("RunID")
                        AttachmentRow("MHID") = r("MHID")
                        AttachmentRow("ConnectionID") = r("ConnectionID")
                        ' An empty FileLocation makes the lookup above fall back to the database
                        ' folder, which is where the image was just moved.
                        AttachmentRow("FileLocation") = ""
                        AttachmentRow("PanoramoFrame") = Navstr
                        ' EndEdit commits the edited or newly added row into AttachmentDT so that
                        ' Update later sees it as modified or added.
                        AttachmentRow.EndEdit

                    End If
                Finally
                    ' The Finally block also runs on Continue For, so every per-detail view is
                    ' disposed whichever way the iteration ends.
                    If DetailViews Is Nothing = False Then
                        DetailViews.Dispose()
                    End If
                End Try
            Next

            ' The command builder derives its INSERT, UPDATE and DELETE statements from the select
            ' text. A plain single-table query over Attachments lets it find the table and key
            ' columns; the DetailID filter is not needed for that.
            CANDDataAdapter.SelectCommand.CommandText = "SELECT * FROM Attachments"

            CANDDataCommandBuilder = New OleDb.OleDbCommandBuilder(CANDDataAdapter)
            ' Passing True makes the generated parameters use column names instead of positional
            ' placeholders.
            CANDDataAdapter.UpdateCommand = CANDDataCommandBuilder.GetUpdateCommand(True)
            CANDDataAdapter.DeleteCommand = CANDDataCommandBuilder.GetDeleteCommand(True)
            CANDDataAdapter.InsertCommand = CANDDataCommandBuilder.GetInsertCommand(True)

            ' Update sends only rows whose state is Added or Modified. AcceptChanges then marks
            ' the in-memory table as matching the database.
            CANDDataAdapter.Update(AttachmentDT)
            AttachmentDT.AcceptChanges()

            Return True

        Catch ex As Exception
            ' The message includes the method name and the full exception text, and the caller
            ' only sees False.
            MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Cleanup runs on every exit, including the early returns. The connection is closed
            ' and disposed last, after the objects that use it.
            If CANDDataCommandBuilder Is Nothing = False Then
                CANDDataCommandBuilder.Dispose()
            End If
            CANDDataCommandBuilder = Nothing

            If AttachmentDT Is Nothing = False Then
                AttachmentDT.Dispose()
            End If
            AttachmentDT = Nothing

            If CANDDataTable Is Nothing = False Then
                CANDDataTable.Dispose()
            End If
            CANDDataTable = Nothing

            If CANDDataCommand Is Nothing = False Then
                CANDDataCommand.Dispose()
            End If
            CANDDataCommand = Nothing

            If CANDDataAdapter Is Nothing = False Then
                CANDDataAdapter.Dispose()
            End If
            CANDDataAdapter = Nothing

            If CANDConnection Is Nothing = False Then
                If CANDConnection.State = ConnectionState.Open Then
                    CANDConnection.Close()
                End If
                CANDConnection.Dispose()
            End If
            CANDConnection = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Builds a relative path by turning both paths into URIs and using Uri.MakeRelativeUri. A base
    ''' without a trailing separator is treated as a file, so its last segment reappears. From
    ''' "C:\Data\Proj\" to "C:\Data\Proj\Images\a.bmp" gives "Images\a.bmp", but from "C:\Data\Proj"
    ''' it gives "Proj\Images\a.bmp". Non-absolute input makes the Uri constructor throw.
    ''' </summary>
    Public Function MakeRelativePath(ByVal fromPath As String, ByVal toPath As String) As String
        If String.IsNullOrEmpty(fromPath) Then
            Throw New ArgumentNullException("fromPath")
        End If

        If String.IsNullOrEmpty(toPath) Then
            Throw New ArgumentNullException("toPath")
        End If

        Dim fromUri As New Uri(fromPath)
        Dim toUri As New Uri(toPath)

        Dim relativeUri As Uri = fromUri.MakeRelativeUri(toUri)
        ' URI text escapes characters such as spaces as %20, so unescaping restores the real file
        ' name characters.
        Dim relativePath As String = Uri.UnescapeDataString(relativeUri.ToString())

        Return relativePath.Replace("/", System.IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Returns True when no upgrade is needed or when the upgrade succeeds. Returns False when the
    ''' user answers No, the copy fails, the upgrade fails, or anything throws.
    ''' Val gives 0 for a missing or non-numeric version, so an enabled standard with no version is
    ''' treated as below 6.
    ''' </summary>
    Private Function PTPACPUpgrade(ByVal PTDBPath As String) As Boolean
        Dim retval As Boolean = False
        Try
            ' Each standard counts only when its flag reads TRUE in any letter case and its major
            ' version is below 6. For example, PACP "true" with version "5.1" qualifies. The
            ' non-short-circuit And/Or operators read every variable even once one clause is
            ' already true.
            If (VariableData.GetVariable(PTDBPath, "PACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "PACPMajorVersion")) < 6) Or _
                (VariableData.GetVariable(PTDBPath, "MACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "MACPMajorVersion")) < 6) Or _
                (VariableData.GetVariable(PTDBPath, "LACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "LACPMajorVersion")) < 6) Then
                Dim AppName As String = "RalnoVo"
                ' Picks the first unused backup name: ".bak", then ".bak_1", ".bak_2", and so on.
                ' If ".bak" and ".bak_1" exist, the copy goes to ".bak_2".
                Dim BakPath As String = PTDBPath & ".bak"
                Dim BakIndex As Integer = 0
                While IO.File.Exists(BakPath)
                    BakIndex += 1
                    BakPath = PTDBPath & ".bak_" & BakIndex
                End While

                ' Builds one line per standard showing its flag, its numeric version and whether
                ' it will be upgraded, using the same test as the condition above. The user sees
                ' this text before agreeing.
                Dim Status As String = ""
                Status &= "PACP Enabled: "
                If VariableData.GetVariable(PTDBPath, "PACP").ToUpper = "TRUE" Then Status &= "YES " Else Status &= "NO "
                Status &= "Version: " & Val(VariableData.GetVariable(PTDBPath, "PACPMajorVersion")) & " Will Be Upgraded: "
                If VariableData.GetVariable(PTDBPath, "PACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "PACPMajorVersion")) < 6 Then Status &= "YES" Else Status &= "NO"
                Status &= vbNewLine
                Status &= "MACP Enabled: "
                If VariableData.GetVariable(PTDBPath, "MACP").ToUpper = "TRUE" Then Status &= "YES " Else Status &= "NO "
                Status &= "Version: " & Val(VariableData.GetVariable(PTDBPath, "MACPMajorVersion")) & " Will Be Upgraded: "
                If VariableData.GetVariable(PTDBPath, "MACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "MACPMajorVersion")) < 6 Then Status &= "YES" Else Status &= "NO"
                Status &= vbNewLine
                Status &= "LACP Enabled: "
                If VariableData.GetVariable(PTDBPath, "LACP").ToUpper = "TRUE" Then Status &= "YES " Else Status &= "NO "
                Status &= "Version: " & Val(VariableData.GetVariable(PTDBPath, "LACPMajorVersion")) & " Will Be Upgraded: "
                If VariableData.GetVariable(PTDBPath, "LACP").ToUpper = "TRUE" And Val(VariableData.GetVariable(PTDBPath, "LACPMajorVersion")) < 6 Then Status &= "YES" Else Status &= "NO"

                Select Case MessageBox.Show("The LorriLia file at this location:" & vbNewLine & vbNewLine & PTDBPath & vbNewLine & vbNewLine & _
                         "is a PACP/MACP/LACP enabled database previous to version 6.0.  The database will be updated per the following:" & vbNewLine & vbNewLine & _
                         Status & vbNewLine & vbNewLine & _
                         "Upgrading the file will include numerous changes to the structure and the data.  Not performing the upgrade will make this data unusable in this version of " & AppName & ".  A copy will be made to here:" & vbNewLine & vbNewLine & _
                         BakPath & vbNewLine & vbNewLine & _
                         "If any of the above information does not seem correct to you, please contact Contoso Software." & vbNewLine & "Do you want to proceed with the upgrade process?", "Upgrade NASSCO Database", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    Case Windows.Forms.DialogResult.Yes
                        ' The copy is checked before anything is touched, so the original is only
                        ' upgraded when a backup exists on disk.
                        IO.File.Copy(PTDBPath, BakPath, True)
                        If IO.File.Exists(BakPath) = True Then
                            ' The upgrade works on the original file in place; the backup copy is
                            ' left as it is.
                            Dim objDBUpgrade As New PT.NASSCO.PTPACPUpgrade
                            objDBUpgrade.LorriLiaPACPDB = PTDBPath
                            ' On failure the user is shown both paths and retval stays False.
                            If objDBUpgrade.UpgradeDB() = False Then
                                MsgBox("Upgrade process failed due to inconsistencies in the database.  Please note the location of the database and it backup:" & vbNewLine & vbNewLine & _
                                    PTDBPath & vbNewLine & _
                                    BakPath & vbNewLine & vbNewLine & _
                                    "Please contact Contoso Software for assistance.", MsgBoxStyle.Critical, "Upgrade Failed")
                            Else
                                retval = True
                            End If
                            objDBUpgrade = Nothing
                        Else
                            MessageBox.Show("Copying of the data file failed.  Upgrading process cancelled", "Upgrade Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Case Windows.Forms.DialogResult.Cancel, Windows.Forms.DialogResult.No
                        retval = False
                    Case Else
                        retval = True
                End Select
            Else
                retval = True
            End If
            Return retval
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Yes when nothing needs saving, or when saving succeeded. Returns No when the user
    ''' declines, which leaves the changes unsaved. Returns Cancel when the user cancels, SaveData
    ''' fails or anything throws. With OnlyInletOutlet True, only the inlet/outlet flag counts: if
    ''' only main data changed, the result is Yes with no save.
    ''' </summary>
    Private Function CheckSave(Optional ByVal OnlyInletOutlet As Boolean = False) As DialogResult
        Dim Retval As DialogResult = DialogResult.Cancel
        Try
            If ((mbolMainNeedSave = True Or mbolInletOutletNeedSave = True) And OnlyInletOutlet = False) Then
                ' With AutoSave on, the prompt is skipped and the change is saved as if the user
                ' had answered Yes.
                If My.Settings.AutoSave = True Then
                    Retval = DialogResult.Yes
                Else
                    Retval = MessageBox.Show("Data has been changed.  Would you like to save the changes?", "Save Data", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                End If
                If Retval = DialogResult.Yes Then
                    If SaveData() = False Then
                        Retval = DialogResult.Cancel
                    End If
                End If
            ElseIf (mbolInletOutletNeedSave = True And OnlyInletOutlet = True) Then
                If My.Settings.AutoSave = True Then
                    Retval = DialogResult.Yes
                Else
                    Retval = MessageBox.Show("Inlet/Outlet info has changed.  Would you like to save the changes?", "Save Data", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                End If
                If Retval = DialogResult.Yes Then
                    If SaveData() = False Then
                        Retval = DialogResult.Cancel
                    End If
                End If
            Else
                Retval = DialogResult.Yes
            End If
            Return Retval
        Catch ex As Exception
            Return DialogResult.Cancel
        End Try
    End Function

#Region "Digisewer functions"
    ''' <summary>
    ''' Edits the INI file line by line, matching keys by exact, case-sensitive prefix at the start
    ''' of the line. LANGUAGE, DEFAULT_DATA_PATH and UNIT are rewritten where present; missing keys
    ''' are not added. FolderName joins the SECTION_NO, INSPECTION_NO and OBSERVATION_NO values with
    ''' underscores. For example, 12, 3 and 7 give "12_3_7", and a missing INSPECTION_NO gives
    ''' "12__7".
    ''' </summary>
    Private Function UpdateDigisewerINI(ByVal INIPath As String, ByVal StagingPath As String, ByVal IsImperial As Boolean, ByRef FolderName As String) As Boolean
        Try
            ' Both the INI file and the staging folder must already exist; otherwise nothing is
            ' read or written.
            If String.IsNullOrEmpty(INIPath) OrElse System.IO.File.Exists(INIPath) = False Then Return False
            If String.IsNullOrEmpty(StagingPath) OrElse IO.Directory.Exists(StagingPath) = False Then Return False

            Dim iniStrings() As String
            iniStrings = System.IO.File.ReadAllLines(INIPath)
            Dim Sewer As String = ""
            Dim Observation As String = ""
            Dim Manhole As String = ""

            For i As Integer = 0 To iniStrings.Length - 1
                If (iniStrings(i).StartsWith("LANGUAGE=") = True) Then
                    iniStrings(i) = "LANGUAGE=USA"
                ElseIf (iniStrings(i).StartsWith("DEFAULT_DATA_PATH=") = True) Then
                    iniStrings(i) = "DEFAULT_DATA_PATH=" & StagingPath
                ElseIf (iniStrings(i).StartsWith("SECTION_NO=") = True) Then
                    Sewer = iniStrings(i).Remove(0, "SECTION_NO=".Length)
                ElseIf (iniStrings(i).StartsWith("INSPECTION_NO=") = True) Then
                    Observation = iniStrings(i).Remove(0, "INSPECTION_NO=".Length)
                ElseIf (iniStrings(i).StartsWith("OBSERVATION_NO=") = True) Then
                    Manhole = iniStrings(i).Remove(0, "OBSERVATION_NO=".Length)
                ElseIf (iniStrings(i).StartsWith("UNIT=") = True) Then
                    ' IIf returns an Object, so ToString turns the chosen "I" or "M" back into
                    ' text.
                    iniStrings(i) = "UNIT=" & IIf(IsImperial = True, "I", "M").ToString
                End If
            Next
            ' FolderName is set before the file is written, so the caller keeps this value even
            ' when the write fails and False is returned.
            FolderName = Sewer & "_" & Observation & "_" & Manhole


            System.IO.File.WriteAllLines(INIPath, iniStrings)


            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a new [Main] section, replacing any existing file. With no path given, it uses a
    ''' fixed location under the Program Files folder and creates the directory if needed. The width
    ''' and height are written under two key pairs, and InspectionDate under three keys. Empty
    ''' arguments produce lines such as "Projekt=". Any exception returns False.
    ''' </summary>
    Private Function WriteINIFile(Optional ByVal INIPath As String = "", Optional ByRef PipeFileName As String = "", Optional ByVal PipeWidthinMM As String = "", Optional ByVal PipeHeightinMM As String = "", Optional ByVal MHFileName As String = "", Optional ByVal StagingPath As String = "", Optional ByVal InspectionFolderName As String = "", Optional ByVal InspectionDate As String = "") As Boolean
        Dim retval As Boolean = False

        Dim stream As IO.StreamWriter

        Try
            If String.IsNullOrEmpty(INIPath) = True Then
                INIPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "MIRAVEL\IKAS32\IKPS.ini")
            End If
            If IO.Directory.Exists(IO.Path.GetDirectoryName(INIPath)) = True Then
                If IO.File.Exists(INIPath) = True Then
                    IO.File.Delete(INIPath)
                End If
            Else
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(INIPath))
            End If
            stream = New IO.StreamWriter(INIPath)
            stream.WriteLine("[Main]")
            stream.WriteLine("HaltungsNr=" & PipeFileName)
            stream.WriteLine("HaltungsBreite=" & PipeWidthinMM)
            stream.WriteLine("HaltungsHoehe=" & PipeHeightinMM)
            stream.WriteLine("HaltungsInspDatum=" & InspectionDate)
            stream.WriteLine("SchachtNr=" & MHFileName)
            stream.WriteLine("LeitungsInspDatum=" & InspectionDate)
            stream.WriteLine("LeitungsBreite=" & PipeWidthinMM)
            stream.WriteLine("LeitungsHoehe=" & PipeHeightinMM)
            stream.WriteLine("Pfad_Filme=" & StagingPath)
            stream.WriteLine("Projekt=" & InspectionFolderName)
            stream.WriteLine("Datum=" & InspectionDate)

            stream.Close()
            stream = Nothing

            retval = True
        Catch ex As Exception
            retval = False
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Replaces each of \ / : " ? * &lt; &gt; | with a space so the text can serve as a single
    ''' file-name segment. For example, "Run 1/2: A" becomes "Run 1 2  A". A null input throws
    ''' inside the Try and comes back as Nothing.
    ''' </summary>
    Private Function RemoveInvaildCharacters(ByVal Path As String) As String
        Try
            Return Path.Replace("\", " ").Replace("/", " ").Replace(":", " ").Replace("""", " ").Replace("?", " ").Replace("*", " ").Replace("<", " ").Replace(">", " ").Replace("|", " ")
        Catch ex As Exception
            Return Path
        End Try
    End Function

#End Region

#Region "File Name Filter"
    ''' <summary>
    ''' Fills a stored file-name template from the Runs or Manholes row for the given ID, replacing
    ''' each {ColumnName} with that column's value. Returns "" for a missing database, an undefined
    ''' type, a non-positive ID, an empty template, a missing row or any placeholder left unfilled.
    ''' A null DBPath throws at the Length check and ends in the error message.
    ''' </summary>
    Private Function GetVideoFilter(ByVal DBPath As String, ByVal Type As InspectionType, ByVal InspectionID As Integer) As String
        Dim Filter As String = ""
        Dim DateFilter As String = ""
        Dim TimeFilter As String = ""

        Dim InspectionConn As OleDb.OleDbConnection = Nothing
        Dim InspectionCmd As OleDb.OleDbCommand = Nothing
        Dim InspectionDA As OleDb.OleDbDataAdapter = Nothing
        Dim InspectionDT As DataTable = Nothing

        Try
            If DBPath.Length <= 0 Then Return ""
            If System.IO.File.Exists(DBPath) = False Then Return ""
            ' Only defined enum values pass. A defined value other than Mainline or Manhole leaves
            ' Filter empty, so the method returns "" below.
            If [Enum].IsDefined(GetType(InspectionType), Type) = False Then Return ""
            If InspectionID <= 0 Then Return ""


            Select Case Type
                Case InspectionType.Mainline
                    Filter = VariableData.GetVariable(DBPath, "MPEG Filter")
                    DateFilter = VariableData.GetVariable(DBPath, "DateFormat")
                    TimeFilter = VariableData.GetVariable(DBPath, "TimeFormat")
                Case InspectionType.Manhole
                    Filter = VariableData.GetVariable(DBPath, "MH MPEG Filter")
                    DateFilter = VariableData.GetVariable(DBPath, "ManholeDateFormat")
                    TimeFilter = VariableData.GetVariable(DBPath, "ManholeTimeFormat")
            End Select

            If Filter.Length <= 0 Then
                Return ""
            Else
                ' A template missing either brace has nothing to fill. It is returned after
                ' character cleanup without opening the database, for example "Video" gives
                ' "Video".
                If (Filter.Contains("{") = False Or Filter.Contains("}") = False) Then Return RemoveInvaildCharacters(Filter) ' Nothing to replace
            End If
            ' Empty format settings fall back to these VB6-style patterns, which VB6.Format
            ' applies below.
            If DateFilter.Length <= 0 Then DateFilter = "m/d/yyyy"
            If TimeFilter.Length <= 0 Then TimeFilter = "h:mm AMPM"

            InspectionConn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & DBPath & """;Jet OLEDB:Database Password=DB_PASSWORD")
            InspectionConn.Open()
            InspectionCmd = InspectionConn.CreateCommand

            Select Case Type
                Case InspectionType.Mainline
                    ' InspectionID is an Integer already checked to be positive, so the
                    ' concatenated query holds only digits after the equals sign.
                    InspectionCmd.CommandText = "SELECT * FROM Runs WHERE RunID = " & InspectionID
                Case InspectionType.Manhole
                    InspectionCmd.CommandText = "SELECT * FROM Manholes WHERE MHID = " & InspectionID
            End Select

            InspectionDA = New OleDb.OleDbDataAdapter(InspectionCmd)
            InspectionDT = New DataTable
            InspectionDA.Fill(InspectionDT)
            If InspectionDT.Rows.Count <= 0 Then Return ""

            ' Only columns named in the template are replaced, and String.Contains matches the
            ' column name case-sensitively. Date columns whose name contains TIME, in any case,
            ' use the time format; other date columns use the date format. Null values remove
            ' their placeholder entirely. For "{RunID}_{StartDate}" with RunID 42, the result
            ' starts with "42_" and ends with the formatted date.
            For Each c As DataColumn In InspectionDT.Columns
                If Filter.Contains("{" & c.ColumnName & "}") Then
                    If (Not InspectionDT.Rows(0).Item(c.ColumnName) Is Nothing) AndAlso (Not InspectionDT.Rows(0).Item(c.ColumnName).Equals(DBNull.Value)) Then
                        If c.DataType.Equals(GetType(DateTime)) Then
                            If c.ColumnName.ToUpper.Contains("TIME") Then
                                Filter = Filter.Replace("{" & c.ColumnName & "}", VB6.Format(InspectionDT.Rows(0).Item(c.ColumnName).ToString, TimeFilter))
                            Else
                                Filter = Filter.Replace("{" & c.ColumnName & "}", VB6.Format(InspectionDT.Rows(0).Item(c.ColumnName).ToString, DateFilter))
                            End If
                        Else
                            Filter = Filter.Replace("{" & c.ColumnName & "}", InspectionDT.Rows(0).Item(c.ColumnName).ToString)
                        End If
                    Else
                        Filter = Filter.Replace("{" & c.ColumnName & "}", "")
                    End If
                End If
            Next

            ' Leftover braces mean a placeholder matched no column in the row. An empty name is
            ' returned then instead of a partly filled one.
            If Filter.Contains("{") And Filter.Contains("}") Then
                Return ""
            Else
                Return RemoveInvaildCharacters(Filter)
            End If

        Catch ex As Exception
            ' Errors are shown to the user and turned into an empty name; the Finally block still
            ' disposes the table, adapter, command and connection.
            MessageBox.Show("Error getting the video filter filename." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        Finally
            If InspectionDT Is Nothing = False Then
                InspectionDT.Dispose()
            End If
            InspectionDT = Nothing
            If InspectionDA Is Nothing = False Then
                InspectionDA.Dispose()
            End If
            InspectionDA = Nothing
            If InspectionCmd Is Nothing = False Then
                InspectionCmd.Dispose()
            End If
            InspectionCmd = Nothing
            If InspectionConn Is Nothing = False Then
                If InspectionConn.State = ConnectionState.Open Then
                    InspectionConn.Close()
                End If
                InspectionConn.Dispose()
            End If
            InspectionConn = Nothing
        End Try
    End Function


#End Region

End Class
End Namespace
