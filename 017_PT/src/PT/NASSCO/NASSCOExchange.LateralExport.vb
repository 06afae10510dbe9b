Option Strict Off
Option Explicit On

Imports ADODB
Imports ADOR
Imports System.Configuration.ConfigurationManager

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

    ''' <summary>
    ''' The Measure preference is read first under LorriLia Scan, then under LorriLia View when that
    ''' gives nothing. A missing key or value is caught and leaves strRes empty.
    ''' </summary>
    Private Function IsMetric(ByVal PTFilePath As String) As Boolean

        Dim LorriLiaCompleteSubKey As String = Nothing

        Dim strFileName As String = System.IO.Path.GetFileNameWithoutExtension(PTFilePath)
        Dim strPFKL As String = "SOFTWARE\VelviRix\LorriLia Scan\Prefs\" & strFileName

        LorriLiaCompleteSubKey = "HKEY_LOCAL_MACHINE\" & strPFKL
        Dim strRes As String = ""
        Try
            strRes = Microsoft.Win32.Registry.GetValue(LorriLiaCompleteSubKey, "Measure", "").ToString()
        Catch eX As Exception
        End Try

        If strRes = "" Then
            strPFKL = "SOFTWARE\VelviRix\LorriLia View\Prefs\" & strFileName
            LorriLiaCompleteSubKey = "HKEY_LOCAL_MACHINE\" & strPFKL
            Try
                strRes = Microsoft.Win32.Registry.GetValue(LorriLiaCompleteSubKey, "Measure", "").ToString()
            Catch eX As Exception
            End Try
        End If

        If strRes Is Nothing Then
            Return False
        End If

        ' Only "METERS", in any case, means metric. An empty or any other value means imperial.
        If strRes.ToUpper() = "METERS" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Exports laterals for one run, or stand-alone laterals when RelatedRunID is 0 or less. Each
    ''' is added, skipped or replaced according to the duplicate check.
    ''' </summary>
    Private Sub ExportLateralSegments(ByVal RelatedRunID As Long, _
                                      ByVal RelatedNASSCOMainlineID As Long)

        Dim intInspectionID As Integer
        Dim rsLateralLorriLiaData As New ADOR.Recordset
        Dim bSkipInsp As Boolean
        Dim strSkip As String
        Dim lngInspectionID As Long
        Dim strSQL As String
        Dim strConnName As String

        Dim strNASSCOLateralID As String
        Dim sngStation As Single
        Dim strLateralDate As String
        Dim strLateralTime As String

        If RelatedRunID > 0 Then
            ' With a run, only connections joined to that run are read. Without one, only
            ' connections that belong to no run are read.
            strSQL = "SELECT * FROM RunsConns, Connections WHERE RunID = " & RelatedRunID
            strSQL = strSQL & " AND RunsConns.ConnectionID = Connections.ConnectionID"
            strConnName = "Connections.ConnectionID"
        Else
            strSQL = "SELECT * FROM Connections WHERE NOT ConnectionID IN (SELECT DISTINCT ConnectionID FROM RunsConns)"
            strConnName = "ConnectionID"
        End If

        ' A static cursor is needed so RecordCount gives a real count for the log below.
        rsLateralLorriLiaData.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        If rsLateralLorriLiaData.RecordCount > 0 And RelatedRunID > 0 Then
            If rsLateralLorriLiaData.RecordCount = 1 Then
                mExportLog.WriteLine("Exporting 1 related lateral.")
            Else
                mExportLog.WriteLine("Exporting " & rsLateralLorriLiaData.RecordCount & " related laterals.")
            End If
        End If

        'Loop through all part of this segment that have data
        Do Until rsLateralLorriLiaData.EOF = True
            'check if this record is included in the skip list
            If mlstInspectionSkipLat.Contains(CInt(rsLateralLorriLiaData.Fields(strConnName).Value)) Then GoTo NextLateral

            'Get Station and Lateral Name from rsPartDetails
            sngStation = 0
            ' A null Distance gives station 0, and null IDs, dates and times give empty strings,
            ' which still feed the duplicate check.
            If Not IsDBNull(rsLateralLorriLiaData.Fields("Distance").Value) Then
                sngStation = CSng(rsLateralLorriLiaData.Fields("Distance").Value)
            End If
            strNASSCOLateralID = ""
            If Not IsDBNull(rsLateralLorriLiaData.Fields("Lateral_Segment_Reference").Value) Then
                strNASSCOLateralID = rsLateralLorriLiaData.Fields("Lateral_Segment_Reference").Value.ToString
            End If

            'Get Date from rsPartDetails
            strLateralDate = ""
            If Not IsDBNull(rsLateralLorriLiaData.Fields("Date").Value) Then
                strLateralDate = rsLateralLorriLiaData.Fields("Date").Value.ToString
            End If
            strLateralTime = ""
            If Not IsDBNull(rsLateralLorriLiaData.Fields("Time").Value) Then
                strLateralTime = rsLateralLorriLiaData.Fields("Time").Value.ToString
            End If

            'Exclude any segments in list
            Dim bExportSegment As Boolean
            ' This filter applies only to stand-alone laterals. Laterals tied to a run are always
            ' exported.
            If RelatedRunID <= 0 Then
                If mbLateralsOnly Then
                    'Considering all Lateral Segments:  Only add segments which are in the export list
                    If mstrInspectionList = "" Then
                        bExportSegment = True
                    Else
                        ' The list is pipe-delimited, so with "|12|40|" ConnectionID 12 matches
                        ' but 4 does not match 40. An empty list exports every segment.
                        bExportSegment = mstrInspectionList.Contains("|" & rsLateralLorriLiaData.Fields("ConnectionID").Value.ToString & "|")
                    End If
                Else
                    'Considering only stand alone Lateral Segments:  Only add segments which are not related to a run
                    Dim rsRunInfo As New ADOR.Recordset

                    strSQL = "SELECT * FROM RunsConns WHERE ConnectionID =" & rsLateralLorriLiaData.Fields("ConnectionID").Value.ToString
                    rsRunInfo.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                    bExportSegment = rsRunInfo.RecordCount = 0
                    rsRunInfo.Close()
                End If
            Else
                bExportSegment = True
            End If

            If bExportSegment Then


            'Create unique lateral ID from NASSCOLateralID, strLateralDate, and sngStation 
            lngInspectionID = NASSCODuplicateLateralFind(strNASSCOLateralID, strLateralDate, strLateralTime, sngStation)

            ' NASSCODuplicateLateralFind returns -1 for a new lateral, 0 to skip it, or the
            ' InspectionID of an existing lateral that should be overwritten.
            Select Case lngInspectionID
                Case -1
                    'This is a unique lateral
                    strSkip = "┌New Inspection:  Lateral " & mstrUniqueLateralInspectionName
                    mExportLog.WriteLine(strSkip)
                    'Continue with creation of an inspection
                    mrsLACPInspections.AddNew()
                    ' The new row's InspectionID is read right after AddNew, so media and
                    ' incidents can be linked to it later.
                    lngInspectionID = mrsLACPInspections.Fields("InspectionID").Value
                    bSkipInsp = False
                Case 0
                    'A duplicate lateral exists.  Skip over this segment
                    strSkip = "┌Match Found:  A lateral inspection " & mstrUniqueLateralInspectionName & " already exists in the inspection collection; Segment skipped."
                    mExportLog.WriteLine(strSkip)
                    bSkipInsp = True
                Case Else
                    'A duplicate lateral exists.  Go to the inspection record for the matched lateral id and update the information storred in the database with the information from this connection (reference lateral)
                    strSkip = "┌Match Found:  A lateral inspection " & mstrUniqueLateralInspectionName & " already exists in the inspection collection; Exported inspection information will replace existing values."
                    ' ADO Find searches forward from the current row, so the cursor goes back to
                    ' the first row first; otherwise a match above the cursor would be missed.
                    mrsLACPInspections.MoveFirst()
                    mrsLACPInspections.Find("InspectionID = " & lngInspectionID)
                    mExportLog.WriteLine(strSkip)
                    'Clear the leateral inspection prior to filling it with data.
                    PLACPInspectionClear(lngInspectionID, True)

                    bSkipInsp = False

            End Select
            End If

            If Not bSkipInsp And bExportSegment Then
                Try
                    'Export data here
                    'Export data to mrsLACPInspections and mrsLACPDefects tables
                    'Get data for database fields from rsPartDetails

                    Dim rsField As ADOR.Field
                    For Each rsField In mrsLACPInspections.Fields
                        Try
                            Select Case rsField.Name
                                Case "InspectionID"
                                    'to be used later
                                    intInspectionID = rsField.Value
                                Case "PACPInspectionID"
                                    ' Only a positive mainline ID links the lateral to a mainline
                                    ' inspection. Otherwise the link is stored as null.
                                    If RelatedNASSCOMainlineID > 0 Then
                                        rsField.Value = RelatedNASSCOMainlineID
                                    Else
                                        'Do not include the match id.  Segment has all D3 information unchanged from originally imported PACP file.
                                        rsField.Value = DBNull.Value
                                    End If
                                Case "Direction"
                                    rsField.Value = rsLateralLorriLiaData.Fields("Direction_of_Survey").Value
                                Case "IsImperial"
                                    ' The flag is stored inverted: metric preferences give
                                    ' IsImperial = False.
                                    rsField.Value = Not mbIsMetric
                                Case "Tap_Location"
                                    rsField.Value = rsLateralLorriLiaData.Fields("Distance").Value
                                ' The sheet letter is always written as null.
                                Case "Sheet_Number" 'Always leave sheet letter out.
                                    rsField.Value = DBNull.Value
                                ' Any other target field is copied from the source field with the
                                ' same name. A missing source field raises a COMException that is
                                ' caught for that field alone, and the loop goes on.
                                Case Else
                                    ' Empty source values are not written, so the target field
                                    ' keeps whatever it already holds.
                                    If rsLateralLorriLiaData.Fields(rsField.Name).Value.ToString.Length > 0 Then

                                        Dim strValue As String
                                        strValue = rsLateralLorriLiaData.Fields(rsField.Name).Value.ToString

                                        ' Older structures are upgraded first and then downgraded
                                        ' for a 4.4 target, so the downgrade always starts from
                                        ' current-format values.
                                        If msngPTStructureVersion < 6 Then
                                            strValue = UpgradeValue(rsField.Name, strValue)
                                        End If

                                        If ExportVersionTarget <= 4.4F Then
                                            'Version 4.4 export...downgrade value if necessary
                                            rsField.Value = DowngradeValuev44(rsField.Name, strValue, ExportVersionTarget)
                                        Else
                                            rsField.Value = strValue
                                        End If
                                    End If
                            End Select
                        Catch ex As System.Runtime.InteropServices.COMException
                            'Typically we get here due to reaching the end of file
                            Select Case ex.ErrorCode
                                ' This error code is swallowed so a single field failure does not
                                ' abort the row.
                                Case -2146825023 'End of file
                                Case Else
                                    Throw
                            End Select
                        End Try
                    Next

                    ' Video path resolution: an existing path is made relative to the output
                    ' folder. Otherwise it is tried relative to the PT file. Failing both, the
                    ' bare file name is used and the video is assumed to be in the output folder.
                    Dim strVideoFolder As String
                    Dim strVideoFilePath As String
170:                strVideoFolder = System.IO.Path.GetDirectoryName(mstrPLACPFilePath)

                    'Determine name for a relative video file at the output location

172:                strVideoFilePath = ""
174:                strVideoFilePath = rsLateralLorriLiaData.Fields("Video_File").Value.ToString

176:                If System.IO.File.Exists(strVideoFilePath) = True Then
                        'This is an absolute path
                        strVideoFilePath = System.IO.Path.GetFullPath(strVideoFilePath)
178:                    strVideoLocation = PathRelative(strVideoFolder, strVideoFilePath)
                    Else
                        'If the video file was not found, assume it is relative to the PT file, turn it into an absolute path and then relative to the path of the ASC file.
180:                    strVideoFilePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mstrPTFilePath), rsLateralLorriLiaData.Fields("Video_File").Value.ToString)
182:                    strVideoFilePath = System.IO.Path.GetFullPath(strVideoFilePath)
184:                    If System.IO.File.Exists(strVideoFilePath) = True Then
                            'This relative path was relative to the lorrilia file and should be converted to a path which is relative to the output location
186:                        strVideoLocation = PathRelative(strVideoFolder, strVideoFilePath)
                        Else
                            'Use the filename without modification.  This file is assumed to already exist at the output location
188:                        strVideoLocation = System.IO.Path.GetFileName(rsLateralLorriLiaData.Fields("Video_File").Value.ToString)
                        End If
                    End If

                    Dim bContinue As Boolean
                    Try
                        bContinue = False
                        ' If Update fails, the pending add or edit is cancelled so the recordset
                        ' is not left in edit mode. Custom fields, media and incidents are then
                        ' skipped because they need a saved inspection row.
                        mrsLACPInspections.Update()
                        mExportLog.WriteLine("└Exported Lateral Inspection: " & mstrUniqueLateralInspectionName & vbNewLine)
                    Catch ex As Exception
                        bContinue = True
                        mrsLACPInspections.CancelUpdate()
                        mExportLog.WriteLine("Error exporting Lateral Segments: " & ex.Message)
                    End Try


                    If bContinue = False Then
                        'Export any custom fields
                        Try
                            PLACPv4CustomExport(True, rsLateralLorriLiaData)
                        Catch ex As Exception
                            mExportLog.WriteLine("Error exporting custom Lateral data: " & ex.Message)
                        End Try


                        'Export lateral media
                        Try
                            PLACPv4MediaExport(strVideoLocation, True, False, intInspectionID, True)
                        Catch ex As Exception
                            mExportLog.WriteLine("Error exporting Lateral media: " & ex.Message)
                        End Try

                        'Export lateral incidents
                        Try
                            ' The joined run query needs the table-qualified ConnectionID name, so
                            ' strConnName differs between the two queries.
                            ExportPipeIncidents(True, intInspectionID, rsLateralLorriLiaData.Fields(strConnName).Value, strVideoLocation)
                        Catch ex As Exception
                            mExportLog.WriteLine("Error exporting Lateral incidents: " & ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    If mrsLACPInspections.EditMode <> ADOR.EditModeEnum.adEditNone Then
                        mrsLACPInspections.CancelUpdate()
                    End If
                    mExportLog.WriteLine(ex.Message)
                End Try
            End If

NextLateral:
            rsLateralLorriLiaData.MoveNext()
        Loop

        rsLateralLorriLiaData.Close()
        rsLateralLorriLiaData = Nothing

    End Sub

End Class
End Namespace
