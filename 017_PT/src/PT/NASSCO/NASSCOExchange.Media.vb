' Moves media references between the PT database (mconPT) and the MACP or PLACP exchange databases
' (mconMACP, mconPLACP) using ADO recordsets. Export copies the Attachments rows of a run or a
' manhole inspection into the exchange media tables. The connection export stores its paths
' relative to the folder of mstrMACPFilePath. Import reads the exchange media rows back into
' Attachments and MHRuns, searching for each file and then leaving it, moving it or copying it
' into mstrVideoArchiveFolder according to m_mediaHandling. Each result goes to mExportLog or
' mImportLog, and a missing image is logged rather than ending the run. The import methods read
' the current row of the caller's recordsets, such as mrsPTRuns, mrsPTMHInspections and
' mrsMACPInspections, so the caller must position those rows first.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.Collections.Generic
Imports System.IO

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements System.IDisposable
    ''' <summary>
    ''' Only the folder of this path is used, not the file. The connection export makes stored paths
    ''' relative to that folder, and both inspection image imports, PLACP included, search under it
    ''' when a stored location does not resolve.
    ''' </summary>
    Private mstrMACPFilePath As String = ""     'MACP file path
    Private mstrOfficialMACPDB As String = ""      'used to retain the original path to the MACP database
    Private mstrOfficialPLACPDB As String = ""      'used to retain the original path to the PLACP database
    Private mbGradingModule As Boolean = True

    Private mlstInspectionSkipMain As New List(Of Integer)
    Private mlstInspectionSkipMH As New List(Of Integer)
    Private mlstInspectionSkipLat As New List(Of Integer)

    ''' <summary>
    ''' This is the target folder for images and videos alike when m_mediaHandling asks for a move
    ''' or a copy. Nothing here creates the folder, so if it does not exist the files stay where
    ''' they are and the log reports the location.
    ''' </summary>
    Private mstrVideoArchiveFolder As String = ""
    Private mstrSnapshotArchiveFolder As String = ""

    '*** Export Media will transfer media reference information into the Attachments table.
    Private Sub MACPConnectionMediaExport(ByVal MHRunID As Long, ByVal Video_Path As String, ByVal MACPConnectionID As Long)
        ' Set only when the Attachments query fails. It then skips the image loop but not the
        ' video row.
        Dim bNoVideo As Boolean
        Dim strImageName As String
        Dim strMediaLoc As String
        Dim rsMH_Connections_Media As New ADOR.Recordset
        Dim rsAttachments As New ADOR.Recordset
        Dim strPTMACPFileFolder As String
        Dim strLogEntry As String
        Dim strAppendedPath As String
        Dim strAttachmentsSQL As String
        Dim strImageFilePath As String
        Dim strPriroDorFile As String
        Dim strPriroDorFilePath As String

        bNoVideo = False
        ' The Attachments rows of this run are the images that become image rows of
        ' MH_Connections_Media.
        strAttachmentsSQL = "SELECT * FROM Attachments WHERE MHRunID = " & MHRunID
        Try
            rsAttachments.Open(strAttachmentsSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        Catch ex As Exception
            bNoVideo = True
        End Try
        ' Opened as the whole table with a keyset, pessimistic cursor so that AddNew and Update
        ' can append rows; each media item becomes a row of its own.
        rsMH_Connections_Media.Open("MH_Connections_Media", mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        ' An empty Video_Path writes no video row. The video row carries Video_File and
        ' Video_File_Path but no Image_Reference, and MACPConnectionMediaImport tells rows apart
        ' by whether Video_File is empty. For example, a Video_Path of C:\Data\Run7\clip.mpg gives
        ' a Video_File of clip.mpg.
        If Video_Path.Length > 0 Then
            strPriroDorFile = IO.Path.GetFileName(Video_Path)
            strPriroDorFilePath = IO.Path.GetDirectoryName(Video_Path)
            Try
                rsMH_Connections_Media.AddNew()
                rsMH_Connections_Media.Fields("ConnectionID").Value = MACPConnectionID
                rsMH_Connections_Media.Fields("Video_File").Value = strPriroDorFile
                ' Only the directory part of what PathRelative returns is stored, because the file
                ' name already sits in Video_File. The base passed to PathRelative is the folder
                ' holding the MACP file.
                strPTMACPFileFolder = IO.Path.GetDirectoryName(mstrMACPFilePath)
                strAppendedPath = PathRelative(strPTMACPFileFolder, Video_Path)
                rsMH_Connections_Media.Fields("Video_File_Path").Value = IO.Path.GetDirectoryName(strAppendedPath)
                rsMH_Connections_Media.Update()
                strLogEntry = ControlChars.Tab & "The video file [" & strAppendedPath & "] was exported to ConnectionID [" & MACPConnectionID & "]"
                mExportLog.WriteLine(strLogEntry)
            Catch ex As System.Runtime.InteropServices.COMException
                MsgBox(ex.Message)
            End Try
        End If
        If Not bNoVideo Then
            ' Each attachment gives one image row. A row that fails is reported, and the loop
            ' still moves on to the next attachment.
            Do While Not rsAttachments.EOF
                strImageName = rsAttachments.Fields("Filename").Value.ToString
                strMediaLoc = rsAttachments.Fields("FileLocation").Value.ToString
                ' FileLocation and Filename are joined so that PathRelative receives the full file
                ' path; for example, D:\Media and a.jpg give D:\Media\a.jpg.
                strImageFilePath = IO.Path.Combine(strMediaLoc, strImageName)
                'adding Images to New File
                Try
                    rsMH_Connections_Media.AddNew()
                    rsMH_Connections_Media.Fields("ConnectionID").Value = MACPConnectionID
                    rsMH_Connections_Media.Fields("Image_Reference").Value = strImageName
                    strPTMACPFileFolder = IO.Path.GetDirectoryName(mstrMACPFilePath)
                    strAppendedPath = PathRelative(strPTMACPFileFolder, strImageFilePath)
                    rsMH_Connections_Media.Fields("Image_Path").Value = IO.Path.GetDirectoryName(strAppendedPath)
                    rsMH_Connections_Media.Update()
                    strLogEntry = ControlChars.Tab & "The image file [" & strAppendedPath & "] was exported to ConnectionID [" & MACPConnectionID & "]"
                    mExportLog.WriteLine(strLogEntry)
                Catch ex As System.Runtime.InteropServices.COMException
                    MsgBox(ex.Message)
                End Try
                rsAttachments.MoveNext()
            Loop
        End If
        ' CloseRecordset does nothing for a recordset that never opened, as happens when the
        ' Attachments query above failed.
        CloseRecordset(rsAttachments)
        CloseRecordset(rsMH_Connections_Media)

    End Sub

    ''' <summary>
    ''' Plain accessors over mstrOfficialPLACPDB; the value is not checked.
    ''' </summary>
    Public Property OfficialPACPLACP_DBPath() As String
        Get
            OfficialPACPLACP_DBPath = mstrOfficialPLACPDB
        End Get
        Set(ByVal value As String)
            mstrOfficialPLACPDB = value
        End Set
    End Property

    ''' <summary>
    ''' Plain accessors over mstrOfficialMACPDB; the value is not checked.
    ''' </summary>
    Public Property OfficialMACP_DBPath() As String
        Get
            OfficialMACP_DBPath = mstrOfficialMACPDB
        End Get
        Set(ByVal value As String)
            mstrOfficialMACPDB = value
        End Set
    End Property

    '*** Import Media Files will import snapshots with a MACPConnectionID
    Private Sub MACPConnectionMediaImport(ByVal MACPConnectionID As Long, ByVal MHRunID As Long)

        ' Although declared as Integer, this counts the video rows handled. Once it leaves 0,
        ' later video rows for the same connection are skipped, so MHRuns keeps only the first
        ' video.
        Dim bNoVideo As Integer
        Dim strImageFileName As String
        Dim rs_MH_Connections_Media As New ADOR.Recordset
        Dim rs_Attachments As New ADOR.Recordset
        Dim rs_MHRuns As New ADOR.Recordset
        Dim strImportFile As String
        Dim strLogEntry As String
        Dim strVideoFilePath As String
        Dim strVideoImportFile As String
        Dim strVideoFileName As String
        Dim strSQL As String
        Dim strMediaArchivePath As String = ""

        strVideoFilePath = ""

        ' Images and the video for the connection come back in one read-only recordset and are
        ' told apart by Video_File.
        strSQL = "SELECT * FROM MH_Connections_Media WHERE ConnectionID = " & MACPConnectionID
        rs_MH_Connections_Media.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        rs_Attachments.Open("Attachments", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        ' The run row must already exist, because its Video_Path is overwritten in place and no
        ' AddNew is done.
        rs_MHRuns.Open("SELECT * FROM MHRuns WHERE MHRunID = " & MHRunID, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        Try
        Do While Not rs_MH_Connections_Media.EOF
            ' A row with an empty Video_File is an image row, which is the form
            ' MACPConnectionMediaExport writes.
            If rs_MH_Connections_Media.Fields("Video_File").Value.ToString.Length = 0 Then
                strImageFileName = rs_MH_Connections_Media.Fields("Image_Reference").Value.ToString
                strImportFile = IO.Path.Combine(rs_MH_Connections_Media.Fields("Image_Path").Value.ToString, strImageFileName)
                ' The archive target keeps only the file name. For example, an Image_Reference of
                ' sub\a.jpg with an archive of E:\Arch gives E:\Arch\a.jpg.
                strMediaArchivePath = IO.Path.Combine(mstrVideoArchiveFolder, IO.Path.GetFileName(strImageFileName))
                Try
                    ' The Attachments row is written before the file is looked up, so an image
                    ' whose file is missing still keeps its name and stored location in the
                    ' company database. A moved or copied image is then pointed at the archive.
                    rs_Attachments.AddNew()
                    rs_Attachments.Fields("MHRunID").Value = MHRunID
                    rs_Attachments.Fields("FileLocation").Value = rs_MH_Connections_Media.Fields("Image_Path").Value
                    rs_Attachments.Fields("Filename").Value = strImageFileName
                    rs_Attachments.Update()
                    If IO.File.Exists(strImportFile) Then  'Image resides in database path
                        strLogEntry = ControlChars.Tab & "[Image Imported]  The image file [" & strImageFileName & "] was located "
                        ' With mediaLeave the file is not touched, and the Attachments row keeps
                        ' the Image_Path written above.
                        If m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                            strMediaArchivePath = strImportFile
                            strLogEntry = strLogEntry & "and remains archived at [" & strMediaArchivePath & "]."
                        Else
                            If My.Computer.FileSystem.DirectoryExists(mstrVideoArchiveFolder) Then
                                ' File.Move and File.Copy do not overwrite, so a file of the same
                                ' name already in the archive raises an error. That error is
                                ' logged, and the row keeps its source FileLocation, because
                                ' FileLocation is only changed after the file operation succeeds.
                                ' The Update then rewrites the row just added, which is still the
                                ' current row.
                                If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                    Try
                                        IO.File.Move(strImportFile, strMediaArchivePath)
                                        rs_Attachments.Fields("FileLocation").Value = mstrVideoArchiveFolder
                                        rs_Attachments.Update()
                                    Catch ex As Exception
                                        strLogEntry = "Error copying " & strImportFile & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                        mImportLog.WriteLine(strLogEntry)
                                        'don't abort because image media CAN be missing
                                    End Try
                                    strLogEntry = strLogEntry & "and moved to [" & strMediaArchivePath & "]."
                                ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                    Try
                                        IO.File.Copy(strImportFile, strMediaArchivePath)
                                        rs_Attachments.Fields("FileLocation").Value = mstrVideoArchiveFolder
                                        rs_Attachments.Update()
                                    Catch ex As Exception
                                        strLogEntry = "Error moving " & strImportFile & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                        mImportLog.WriteLine(strLogEntry)
                                        'don't abort because image media CAN be missing
                                    End Try
                                    strLogEntry = strLogEntry & "and copied to [" & strMediaArchivePath & "]."
                                End If
                            ElseIf strMediaArchivePath.Length = 0 Then
                                strLogEntry = strLogEntry & "but an archive location has not been specified."
                            Else
                                strLogEntry = strLogEntry & "but the archive location [" & strMediaArchivePath & "] is invalid."
                            End If
                        End If
                        mImportLog.WriteLine(strLogEntry)
                    Else
                        ' An empty Image_Reference produces no log line, but its Attachments row
                        ' was still written above.
                        If Len(strImageFileName) > 0 Then
                            strLogEntry = ControlChars.Tab & "[Image Not Found]  The image file [" & strImageFileName & "] associated with "
                            strLogEntry = strLogEntry & "MACP ConnectionID [" & MACPConnectionID
                            strLogEntry = strLogEntry & "] could not be located."
                            mImportLog.WriteLine(strLogEntry)
                        End If
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    Dim i As Integer = ex.ErrorCode
                    MessageBox.Show(ex.Message, "Error adding MHConnection Media", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Else
                If bNoVideo = 0 Then
                    'adding video file to file MHRuns file
                    strVideoFileName = rs_MH_Connections_Media.Fields("Video_File").Value.ToString
                    ' Video_File_Path and Video_File are joined exactly as stored, so a relative
                    ' path is checked by File.Exists against the current working directory.
                    strVideoImportFile = IO.Path.Combine(rs_MH_Connections_Media.Fields("Video_File_Path").Value.ToString, strVideoFileName)
                    ' The video path is written to the current MHRuns row selected by MHRunID,
                    ' before checking whether the file exists, and rewritten to the archive path
                    ' once the file is moved or copied there.
                    rs_MHRuns.Fields("Video_Path").Value = strVideoImportFile
                    rs_MHRuns.Update()
                    bNoVideo += 1
                    If IO.File.Exists(strVideoImportFile) Then
                        strLogEntry = ControlChars.Tab & "[Video Imported]  The video file [" & strVideoFileName & "] was located "
                        If m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                            strVideoFilePath = strVideoImportFile
                            strLogEntry = strLogEntry & "and remains archived at [" & strVideoFilePath & "]."
                        Else
                            strVideoFilePath = IO.Path.Combine(mstrVideoArchiveFolder, strVideoFileName)
                            ' Unlike the image branch, the video Move and Copy have no local error
                            ' handling. A failure leaves the loop and reaches the caller.
                            If My.Computer.FileSystem.DirectoryExists(mstrVideoArchiveFolder) Then
                                If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                    IO.File.Move(strVideoImportFile, strVideoFilePath)
                                    strLogEntry = strLogEntry & "and moved to [" & strVideoFilePath & "]."
                                ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                    IO.File.Copy(strVideoImportFile, strVideoFilePath)
                                    strLogEntry = strLogEntry & "and copied to [" & strVideoFilePath & "]."
                                End If
                                ' Video_Path is switched to the archive copy only when the archive
                                ' folder exists; otherwise it stays at the source path written
                                ' above.
                                rs_MHRuns.Fields("Video_Path").Value = strVideoFilePath
                                rs_MHRuns.Update()
                            Else
                                strLogEntry = strLogEntry & "but the archive location [" & strVideoFilePath & "] is invalid."
                            End If
                        End If
                        mImportLog.WriteLine(strLogEntry)   'at this point the report has found a video associated with the current connectionID and has processed the file
                    ElseIf Len(strVideoFileName) > 0 Then
                        strLogEntry = ControlChars.Tab & "[Video Not Found]  The video file [" & strVideoFileName & "] associated with "
                        strLogEntry = strLogEntry & "MACP ConnectionID [" & MACPConnectionID
                        strLogEntry = strLogEntry & "] could not be located."
                        mImportLog.WriteLine(strLogEntry)
                    End If
                End If
            End If
            rs_MH_Connections_Media.MoveNext()
        Loop
        ' The recordsets are closed when the loop finishes and also when an exception above
        ' leaves it.
        Finally
            CloseRecordset(rs_MHRuns)
            CloseRecordset(rs_Attachments)
            CloseRecordset(rs_MH_Connections_Media)
        End Try
        rs_MHRuns = Nothing
        rs_Attachments = Nothing
        rs_MH_Connections_Media = Nothing
    End Sub

    ''' <summary>
    ''' Copies each Attachments row of PT manhole PT_MHID into MH_Inspections_Media under
    ''' InspectionID MACP_MHID. Filename and FileLocation are stored as they are, not made relative
    ''' to the MACP file as in the connection export.
    ''' </summary>
    Private Sub MACPInspectionImagesExport(ByVal PT_MHID As Long, ByVal MACP_MHID As Long)
        Dim rsAttachments As New ADOR.Recordset
        Dim rsMH_Inspections_Media As New ADOR.Recordset
        Dim strAttachmentsSQL As String
        Dim ex As System.Runtime.InteropServices.COMException

        strAttachmentsSQL = "SELECT * FROM Attachments WHERE MHID = " & PT_MHID
        Try
            rsAttachments.Open(strAttachmentsSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            rsMH_Inspections_Media.Open("MH_Inspections_Media", mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

        Catch ex
            Dim i As Integer = ex.ErrorCode
            ' An error code of 0 is not reported. If opening fails, any opened recordset is
            ' closed and nothing is exported.
            If i <> 0 Then
                MessageBox.Show(ex.Message, "Error Opening Table")
            End If
            CloseRecordset(rsAttachments)
            CloseRecordset(rsMH_Inspections_Media)
            Exit Sub
        End Try
        ' Each attachment becomes one image row; this method adds no video row to the MACP table.
        Do While Not rsAttachments.EOF
            rsMH_Inspections_Media.AddNew()
            rsMH_Inspections_Media.Fields("Image_Name").Value = rsAttachments.Fields("Filename").Value
            rsMH_Inspections_Media.Fields("Image_Location").Value = rsAttachments.Fields("FileLocation").Value
            rsMH_Inspections_Media.Fields("InspectionID").Value = MACP_MHID
            rsMH_Inspections_Media.Update()
            rsAttachments.MoveNext()
        Loop
        rsMH_Inspections_Media.Close()
        rsMH_Inspections_Media = Nothing
        rsAttachments.Close()
        rsAttachments = Nothing
    End Sub

    ''' <summary>
    ''' bLateral picks both the source table and the Attachments key column. Lateral media is keyed
    ''' by ConnectionID, pipe media by RunID, taken from the current LorriLia row
    ''' (mrsPTLatInspections or mrsPTRuns); InspectionID is the exchange file's.
    ''' </summary>
    Private Sub PLACPInspectionImagesImport(ByVal bRelativePath As Boolean, ByVal bLateral As Boolean, ByVal InspectionID As Long)
        Dim InspectionIDField As String
        Dim rs_PLACP_Media As ADOR.Recordset
        Dim rs_Attachments As New ADOR.Recordset
        Dim strImageFileName As String = ""
        Dim strMediaLoc As String = ""
        Dim strImageFilePath As String
        Dim strImageFileDir As String = ""
        Dim strClipImageFile As String = ""
        Dim strSQL As String
        Dim strWhere As String
        Dim strLogEntry As String
        Dim strMediaArchivePath As String = ""
        Dim strRelImagePath As String = ""
        Dim strRelVideoPath As String = ""
        Dim strNestedImageFolder As String
        Try
            rs_Attachments = New ADOR.Recordset

            If bLateral Then
                strWhere = "SELECT * FROM LACP_Media_Inspections WHERE InspectionID = " & InspectionID
                InspectionIDField = "ConnectionID"
            Else
                strWhere = "SELECT * FROM Media_Inspections WHERE InspectionID = " & InspectionID
                InspectionIDField = "RunID"
            End If
            rs_PLACP_Media = New ADOR.Recordset
            ' A static cursor makes RecordCount known, and a count of zero skips the loop.
            rs_PLACP_Media.Open(strWhere, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            rs_Attachments.Open("Attachments", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            If rs_PLACP_Media.RecordCount > 0 Then
                Do While Not rs_PLACP_Media.EOF
                    ' A row with an empty Image_Name is passed over and adds no Attachments row.
                    If rs_PLACP_Media.Fields("Image_Name").Value.ToString.Length > 0 Then
                        strImageFileName = rs_PLACP_Media.Fields("Image_Name").Value.ToString
                        strMediaLoc = rs_PLACP_Media.Fields("Image_Location").Value.ToString
                        strImageFilePath = IO.Path.Combine(rs_PLACP_Media.Fields("Image_Location").Value.ToString, strImageFileName)
                        strClipImageFile = strImageFilePath
                        strMediaArchivePath = IO.Path.Combine(mstrVideoArchiveFolder, IO.Path.GetFileName(strImageFileName))
                        ' The second try is the image name under the folder of mstrMACPFilePath.
                        ' The third try, made only when Image_Location has no colon and so no
                        ' drive, is that folder plus Image_Location plus the name. With
                        ' D:\Exch\job.mdb, Pics and a.jpg, the three tries are Pics\a.jpg against
                        ' the working directory, then D:\Exch\a.jpg, then D:\Exch\Pics\a.jpg.
                        If Not IO.File.Exists(strImageFilePath) Then
                            strNestedImageFolder = IO.Path.Combine(IO.Path.GetDirectoryName(mstrMACPFilePath), strImageFileName)
                            strImageFilePath = IO.Path.GetFullPath(strNestedImageFolder)
                        End If
                        If Not IO.File.Exists(strImageFilePath) Then
                            If InStr(rs_PLACP_Media.Fields("Image_Location").Value.ToString, ":") = 0 Then  'it's a relative path
                                strNestedImageFolder = IO.Path.Combine(IO.Path.GetDirectoryName(mstrMACPFilePath), rs_PLACP_Media.Fields("Image_Location").Value.ToString)
                                strImageFilePath = IO.Path.Combine(strNestedImageFolder, strImageFileName)
                                strImageFilePath = IO.Path.GetFullPath(strImageFilePath)
                                strClipImageFile = strImageFilePath
                            End If
                        End If
                        ' From here on, strImageFilePath names the file that was found. After a
                        ' successful move or copy it names the archive copy, which the
                        ' FileLocation chosen below relies on.
                        If IO.File.Exists(strImageFilePath) Then  'Image resides in database path with .MAC file
                            strLogEntry = "[Image Imported]  The image file [" & strImageFileName & "] was located "
                            If m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                                strMediaArchivePath = strImageFilePath
                                strLogEntry = strLogEntry & "and remains archived at [" & strMediaArchivePath & "]."
                            Else
                                If My.Computer.FileSystem.DirectoryExists(mstrVideoArchiveFolder) Then
                                    If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                        Try
                                            IO.File.Move(strImageFilePath, strMediaArchivePath)
                                            strImageFilePath = strMediaArchivePath
                                        Catch ex As Exception
                                            strLogEntry = "Error copying " & strImageFilePath & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                            mImportLog.WriteLine(strLogEntry)
                                            'don't abort because image media CAN be missing
                                        End Try
                                        strLogEntry = strLogEntry & "and moved to [" & strMediaArchivePath & "]."
                                    ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                        Try
                                            IO.File.Copy(strImageFilePath, strMediaArchivePath)
                                            strImageFilePath = strMediaArchivePath
                                        Catch ex As Exception
                                            strLogEntry = "Error moving " & strImageFilePath & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                            mImportLog.WriteLine(strLogEntry)
                                            'don't abort because image media CAN be missing
                                        End Try
                                        strLogEntry = strLogEntry & "and copied to [" & strMediaArchivePath & "]."
                                    End If
                                ElseIf strMediaArchivePath.Length = 0 Then
                                    strLogEntry = strLogEntry & "but an archive location has not been specified."
                                Else
                                    strLogEntry = strLogEntry & "but the archive location [" & strMediaArchivePath & "] is invalid."
                                End If
                            End If
                            mImportLog.WriteLine(strLogEntry)   'at this point the report has found an image associated with the current inspection and has processed the file
                        Else
                            If Len(strImageFileName) > 0 Then
                                strLogEntry = "[Image Not Found]  The image file [" & strImageFileName & "] associated with "
                                strLogEntry = strLogEntry & "Pipe Inspection [" & mstrUniqueInspectionName
                                strLogEntry = strLogEntry & "] could not be located."
                                mImportLog.WriteLine(strLogEntry)
                            End If
                        End If
                        'at this point we need to find the PLACP_Media record that matches the unique inspectionID and gather the image records
                        'add images to Attachments table in PT
                        rs_Attachments.AddNew()
                        ' The Attachments row is added whether or not the file was found. The key
                        ' comes from the current row of mrsPTLatInspections or mrsPTRuns, so that
                        ' row must belong to this inspection.
                        rs_Attachments.Fields(InspectionIDField).Value = If(bLateral, mrsPTLatInspections, mrsPTRuns).Fields(InspectionIDField).Value
                        rs_Attachments.Fields("Filename").Value = strImageFileName
                        ' When the file was found, FileLocation records the folder where it now
                        ' is (the archive once moved or copied there). Otherwise the location is
                        ' kept exactly as the exchange file gave it.
                        If IO.File.Exists(strImageFilePath) Then
                            rs_Attachments.Fields("FileLocation").Value = IO.Path.GetDirectoryName(strImageFilePath)
                        Else
                            rs_Attachments.Fields("FileLocation").Value = strMediaLoc
                        End If
                        Try
                            rs_Attachments.Update()
                        Catch ex As System.Runtime.InteropServices.COMException
                            ' CancelUpdate discards the pending duplicate so the next AddNew
                            ' starts from an empty edit buffer. Other failures are shown, and the
                            ' loop goes on.
                            If ex.ErrorCode = -2147217887 Then    'duplicate record
                                rs_Attachments.CancelUpdate()
                            Else
                                MessageBox.Show(ex.Message, "Image Import Error")
                            End If
                        End Try

                    End If
                    rs_PLACP_Media.MoveNext()
                Loop
            End If
            rs_PLACP_Media.Close()
            rs_PLACP_Media = Nothing
            rs_Attachments.Close()
            rs_Attachments = Nothing
        Catch ex As Exception

        Finally
            ' An exception earlier in the method ends it through the empty Catch with no message.
            ' These calls then close whichever recordset is still open. After the normal path both
            ' variables are Nothing, so CloseRecordset returns at once.
            CloseRecordset(rs_PLACP_Media)
            CloseRecordset(rs_Attachments)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same search, archive and Attachments steps as PLACPInspectionImagesImport, but for
    ''' the current mrsMACPInspections row. Each new Attachments row is keyed by MHID from the
    ''' current mrsPTMHInspections row, so the two recordsets must sit on matching inspections.
    ''' </summary>
    Private Sub MACPInspectionImagesImport(ByVal bolRelativePath As Boolean)
        Dim rs_MACP_Media As ADOR.Recordset
        Dim rs_Attachments As New ADOR.Recordset
        Dim strImageFileName As String = ""
        Dim strMediaLoc As String = ""
        Dim strImageFilePath As String
        Dim strClipImageFile As String = ""
        Dim lngInspectionID As Long
        Dim strWhere As String
        Dim strLogEntry As String
        Dim strMediaArchivePath As String = ""
        Dim strNestedImageFolder As String

        ' CLng throws on a Null value, so the current inspection row must carry an InspectionID.
        lngInspectionID = CLng(mrsMACPInspections.Fields("InspectionID").Value)
        strWhere = "SELECT * FROM MH_Inspections_Media WHERE InspectionID = " & lngInspectionID
        rs_MACP_Media = New ADOR.Recordset
        rs_MACP_Media.Open(strWhere, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        rs_Attachments.Open("Attachments", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        If rs_MACP_Media.RecordCount > 0 Then
            Do While Not rs_MACP_Media.EOF
                If rs_MACP_Media.Fields("Image_Name").Value.ToString.Length > 0 Then
                    strImageFileName = rs_MACP_Media.Fields("Image_Name").Value.ToString
                    strMediaLoc = rs_MACP_Media.Fields("Image_Location").Value.ToString
                    strImageFilePath = IO.Path.Combine(rs_MACP_Media.Fields("Image_Location").Value.ToString, strImageFileName)
                    strClipImageFile = strImageFilePath
                    strMediaArchivePath = IO.Path.Combine(mstrVideoArchiveFolder, IO.Path.GetFileName(strImageFileName))
                    ' Same fallback as the PLACP import: first the MACP file's folder plus the
                    ' name, then, for a location without a colon, that folder plus Image_Location
                    ' plus the name.
                    If Not IO.File.Exists(strImageFilePath) Then
                        strNestedImageFolder = IO.Path.Combine(IO.Path.GetDirectoryName(mstrMACPFilePath), strImageFileName)
                        strImageFilePath = IO.Path.GetFullPath(strNestedImageFolder)
                    End If
                    If Not IO.File.Exists(strImageFilePath) Then
                        If InStr(rs_MACP_Media.Fields("Image_Location").Value.ToString, ":") = 0 Then  'it's a relative path
                            strNestedImageFolder = IO.Path.Combine(IO.Path.GetDirectoryName(mstrMACPFilePath), rs_MACP_Media.Fields("Image_Location").Value.ToString)
                            strImageFilePath = IO.Path.Combine(strNestedImageFolder, strImageFileName)
                            strImageFilePath = IO.Path.GetFullPath(strImageFilePath)
                            strClipImageFile = strImageFilePath
                        End If
                    End If
                    If IO.File.Exists(strImageFilePath) Then  'Image resides in database path with .MAC file
                        strLogEntry = "[Image Imported]  The image file [" & strImageFileName & "] was located "
                        If m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                            strMediaArchivePath = strImageFilePath
                            strLogEntry = strLogEntry & "and remains archived at [" & strMediaArchivePath & "]."
                        Else
                            If My.Computer.FileSystem.DirectoryExists(mstrVideoArchiveFolder) Then
                                If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                    Try
                                        IO.File.Move(strImageFilePath, strMediaArchivePath)
                                        strImageFilePath = strMediaArchivePath
                                    Catch ex As Exception
                                        strLogEntry = "Error copying " & strImageFilePath & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                        mImportLog.WriteLine(strLogEntry)
                                        'don't abort because image media CAN be missing
                                    End Try
                                    strLogEntry = strLogEntry & "and moved to [" & strMediaArchivePath & "]."
                                ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                    Try
                                        IO.File.Copy(strImageFilePath, strMediaArchivePath)
                                        strImageFilePath = strMediaArchivePath
                                    Catch ex As Exception
                                        strLogEntry = "Error moving " & strImageFilePath & " to " & mstrVideoArchiveFolder & ". " & Err.Description
                                        mImportLog.WriteLine(strLogEntry)
                                        'don't abort because image media CAN be missing
                                    End Try
                                    strLogEntry = strLogEntry & "and copied to [" & strMediaArchivePath & "]."
                                End If
                            ElseIf strMediaArchivePath.Length = 0 Then
                                strLogEntry = strLogEntry & "but an archive location has not been specified."
                            Else
                                strLogEntry = strLogEntry & "but the archive location [" & strMediaArchivePath & "] is invalid."
                            End If
                        End If
                        mImportLog.WriteLine(strLogEntry)   'at this point the report has found an image associated with the current inspection and has processed the file
                    Else
                        If Len(strImageFileName) > 0 Then
                            strLogEntry = "[Image Not Found]  The image file [" & strImageFileName & "] associated with "
                            strLogEntry = strLogEntry & "MACP Inspection [" & mstrUniqueInspectionName
                            strLogEntry = strLogEntry & "] could not be located."
                            mImportLog.WriteLine(strLogEntry)
                        End If
                    End If
                    'at this point we need to find the MACP_Media record that matches the unique inspectionID and gather the image records
                    'add images to Attachments table in PT
                    rs_Attachments.AddNew()
                    ' As in the PLACP import, the row is written even when no file was found,
                    ' keeping the stored Image_Location.
                    rs_Attachments.Fields("MHID").Value = mrsPTMHInspections.Fields("MHID")
                    rs_Attachments.Fields("Filename").Value = strImageFileName
                    If IO.File.Exists(strImageFilePath) Then
                        rs_Attachments.Fields("FileLocation").Value = IO.Path.GetDirectoryName(strImageFilePath)
                    Else
                        rs_Attachments.Fields("FileLocation").Value = strMediaLoc
                    End If
                    Try
                        rs_Attachments.Update()
                    Catch ex As System.Runtime.InteropServices.COMException
                        ' The duplicate is cancelled so the next AddNew starts clean; any other
                        ' error is shown and the loop continues.
                        If ex.ErrorCode = -2147217887 Then    'duplicate record
                            rs_Attachments.CancelUpdate()
                        Else
                            MessageBox.Show(ex.Message, "Image Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End Try
                End If
                rs_MACP_Media.MoveNext()
            Loop
        End If
        rs_MACP_Media.Close()
        rs_MACP_Media = Nothing
        rs_Attachments.Close()
        rs_Attachments = Nothing
    End Sub
    ''' <summary>
    ''' Returns True when both strings are equal after upper-casing and dropping everything except A
    ''' to Z and 0 to 9. For example, MH-01a and mh 01A both reduce to MH01A. Two strings made only
    ''' of spaces or punctuation both reduce to empty and also match.
    ''' </summary>
    Private Function RoughMatch(ByVal str1 As String, ByVal str2 As String) As Boolean
        Dim strTest As String
        Dim i As Integer
        Dim lngAsciiVal As Long
        Dim strString1 As String = ""
        Dim strString2 As String = ""
        For i = 0 To Len(str1) - 1
            strTest = str1.ToUpper.Substring(i, 1)
            lngAsciiVal = Asc(strTest)
            ' 65 to 90 are A to Z and 48 to 57 are 0 to 9, so accented letters, spaces and
            ' punctuation are all dropped.
            If (lngAsciiVal >= 65 And lngAsciiVal <= 90) Or (lngAsciiVal >= 48 And lngAsciiVal <= 57) Then
                strString1 = strString1 + strTest
            End If
        Next
        For i = 0 To Len(str2) - 1
            strTest = str2.ToUpper.Substring(i, 1)
            lngAsciiVal = Asc(strTest)
            If (lngAsciiVal >= 65 And lngAsciiVal <= 90) Or (lngAsciiVal >= 48 And lngAsciiVal <= 57) Then
                strString2 = strString2 + strTest
            End If
        Next
        RoughMatch = strString1 = strString2
    End Function

    ''' <summary>
    ''' Shared teardown that accepts Nothing or an already closed recordset, so callers can use it
    ''' on every exit path. A pending AddNew or edit is cancelled first, so Close never meets an
    ''' unfinished row.
    ''' </summary>
    Private Sub CloseRecordset(ByVal rs As ADOR.Recordset)
        If rs Is Nothing OrElse rs.State = ADOR.ObjectStateEnum.adStateClosed Then Exit Sub
        If rs.EditMode <> ADOR.EditModeEnum.adEditNone Then rs.CancelUpdate()
        rs.Close()
    End Sub
    Public Sub New()
    End Sub


#Region "IDisposable Support"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Both logs are disposed together. An error from either is ignored, the references are
        ' cleared in Finally, and disposedValue then makes a second call do nothing.
        If Not Me.disposedValue Then
            Try
                mImportLog.Dispose()
                mExportLog.Dispose()
            Catch ex As Exception
            Finally
                mImportLog = Nothing
                mExportLog = Nothing
            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object once it has been disposed
        ' explicitly.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Runs on the BackgroundWorker thread, where mbMACPFile chooses between the MACP and PLACP
    ''' export. An exception from either export is passed by the worker to its RunWorkerCompleted
    ''' event.
    ''' </summary>
    Private Sub mBGWExport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBGWExport.DoWork
        If mbMACPFile Then
            BGMACPExport()
        Else
            BGPLACPExport()
        End If
    End Sub

End Class
End Namespace
