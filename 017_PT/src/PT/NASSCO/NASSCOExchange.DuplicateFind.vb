' Decides, for each incoming lateral, mainline or manhole inspection, whether the import should
' skip it, overwrite an existing record or add it as new. It does this by querying the exchange
' database for a record with the same keys and applying the class-wide duplicate behaviour, which
' an "ask" dialog can replace for the rest of the run. The three finders share one return
' convention: -1 means import as new, 0 means skip, and any other value is the InspectionID to
' overwrite. The helpers locate empty template exchange files, read and write values under one
' machine-wide registry key, and let the user pick an exchange file. A further routine copies
' condition images into the Attachments table, using unique names and a folder containment check.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb
Imports System.Math
Imports PT.EnumerationsM

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable


#Region "Duplicate Inspection Identification"
    ''' <summary>
    ''' Despite the header wording, a missing match returns -1 (import), not 0, and 0 means skip. An
    ''' empty time, or a tap location of zero or less, drops that column from the query, so any time
    ''' or any tap location on that date then counts as a match. As a side effect the method sets
    ''' mstrUniqueLateralInspectionName, which the dialog and the log line use.
    ''' </summary>
    Private Function NASSCODuplicateLateralFind(ByVal lateralSegmentReference As String, ByVal inspectionDate As String, ByVal inspectionTime As String, ByVal tap_Location As Single) As Long
        'Routine checks for duplicate inspections in the database
        'Returns the ID of any duplicate record found, otherwise returns 0
        Dim rs As ADOR.Recordset = Nothing
        Try
            rs = New ADOR.Recordset
            Dim strSQL As String
            Dim strMessage As String
            Dim strImportDate As String

            ' Single quotes are doubled so a reference such as A'1 becomes the literal 'A''1' and
            ' the WHERE clause stays one string.
            strSQL = "SELECT * FROM LACP_Inspections WHERE Lateral_Segment_Reference = '" & lateralSegmentReference.Replace("'", "''") & "'"
            ' The same unformatted date feeds both the Access #...# date literal and the readable
            ' name, so both show the same value.
            strImportDate = NASSCODateUnformat(inspectionDate)
            strSQL = strSQL & " AND Date = #" & strImportDate & "#"       'just a prep
            ' The name is kept in a class field rather than a local, so it is still available to
            ' other members after this call returns.
            mstrUniqueLateralInspectionName = lateralSegmentReference & " on " & strImportDate
            If Len(inspectionTime) > 0 Then
                strSQL = strSQL & " AND Time = #" & inspectionTime & "#"
                ' CDate throws on a time it cannot parse. The Catch then returns 0, so a malformed
                ' time makes the inspection be skipped rather than imported.
                mstrUniqueLateralInspectionName = mstrUniqueLateralInspectionName & " at " & Format(CDate(inspectionTime), "hh:mm tt")
            End If
            ' A zero tap location is treated as "not given" and widens the match rather than
            ' matching rows whose tap location is zero.
            If tap_Location > 0 Then
                strSQL = strSQL & " AND Tap_Location = " & tap_Location
            End If
            ' A static cursor is required so RecordCount returns a real row count; forward-only
            ' ADO cursors report -1 and would hide every duplicate.
            rs.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            ' When several rows match, only the first row's InspectionID is returned for an
            ' overwrite.
            If rs.RecordCount > 0 Then
                strMessage = "Duplicate Inspection Found: " & mstrUniqueLateralInspectionName & "."
                ' This default of 0 also covers an mdupeBehavior value that matches none of the
                ' four branches below, so such a value means skip.
                NASSCODuplicateLateralFind = 0

                If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                    strMessage = strMessage & " Inspection skipped."
                    NASSCODuplicateLateralFind = 0
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                    strMessage = strMessage & " Overwrite inspection."
                    NASSCODuplicateLateralFind = rs.Fields("InspectionID").Value
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                    strMessage = strMessage & " Allow duplicate."
                    NASSCODuplicateLateralFind = -1
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then
                    'handle this occurrence
                    Dim dupeHandler As New DuplicateHandler
                    dupeHandler.InspectionID = mstrUniqueLateralInspectionName
                    dupeHandler.InspectionType = DuplicateHandler.InspectionTypes.itLateral
                    ' ShowDialog blocks until the user closes the form. The choice is read
                    ' afterwards, and anything other than overwrite or import, including closing
                    ' the window, falls to Case Else and skips.
                    dupeHandler.ShowDialog()

                    ' The dialog has its own DuplicateBehaviorConstants enum. Under Option Strict
                    ' Off, assigning it to mdupeBehavior below converts it by numeric value.
                    Select Case dupeHandler.DuplicateBehavior
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeOverwrite
                            NASSCODuplicateLateralFind = rs.Fields("InspectionID").Value
                            strMessage = strMessage & " Overwrite inspection."
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeImport
                            NASSCODuplicateLateralFind = -1
                            strMessage = strMessage & " Allow duplicate."
                        Case Else
                            strMessage = strMessage & " Inspection skipped."
                            NASSCODuplicateLateralFind = 0
                    End Select

                    ' Storing the choice turns later duplicates in this run into the matching
                    ' non-ask branch, so the dialog stops appearing.
                    If dupeHandler.chkApplyAll.Checked Then
                        mdupeBehavior = dupeHandler.DuplicateBehavior
                    End If

                    ' The dialog's result and checkbox are read before Close, because the form's
                    ' values are taken after ShowDialog returns.
                    dupeHandler.Close()
                End If

                ' A log line is written only when a duplicate was found; the no-duplicate path and
                ' the error path write nothing.
                mExportLog.WriteLine(strMessage)

            Else
                'no duplicate, return success result
                NASSCODuplicateLateralFind = -1

            End If

        Catch ex As Exception
            ' Any failure, including a bad time, a query error or a missing InspectionID column,
            ' yields 0, which callers treat as skip.
            NASSCODuplicateLateralFind = 0
        Finally
            ' The Nothing test covers a failure in New itself. The state test avoids closing a
            ' recordset whose Open failed.
            If Not rs Is Nothing Then
                If rs.State = ADOR.ObjectStateEnum.adStateOpen Then rs.Close()
                rs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like the lateral finder but keys on the upstream and downstream manhole pair and has
    ''' no tap column. It sets mstrUniqueInspectionName as a side effect. The duplicate result is
    ''' gathered in intResult and returned once, after logging.
    ''' </summary>
    Private Function NASSCODuplicatePipeInspectionFind(ByVal usmh As String, ByVal dsmh As String, ByVal inspectionDate As String, ByVal inspectionTime As String) As Long
        'Routine checks for duplicate inspections in the database
        'Returns the ID of any duplicate record found, otherwise returns 0
        Dim rs As ADOR.Recordset = Nothing
        Try
            rs = New ADOR.Recordset
            Dim strSQL As String
            Dim strMessage As String
            Dim strImportDate As String
            Dim strUniqueInspectionName As String
            Dim intResult As Integer

            ' The 2.2 target names the downstream column with a space, so it must be bracketed.
            ' Every other target uses underscores. Matching is exact Single equality, so for
            ' example 4.2F takes the Else query.
            If ExportVersionTarget = 2.2F Then
                strSQL = "SELECT * FROM Inspections WHERE [Upstream_MH] = '" & usmh.Replace("'", "''") & "' AND [Downstream MH] = '" & dsmh.Replace("'", "''") & "'"
            Else
                strSQL = "SELECT * FROM Inspections WHERE Upstream_MH = '" & usmh.Replace("'", "''") & "' AND Downstream_MH = '" & dsmh.Replace("'", "''") & "'"
            End If
            strImportDate = NASSCODateUnformat(inspectionDate)
            strSQL = strSQL & " AND Date = #" & strImportDate & "#"       'just a prep
            ' For example, usmh MH1 and dsmh MH2 give "MH1-MH2 on <date>", followed by " at hh:mm
            ' AM/PM" when a time is supplied.
            mstrUniqueInspectionName = usmh & "-" & dsmh & " on " & strImportDate
            If Len(inspectionTime) > 0 Then
                strSQL = strSQL & " AND Time = #" & inspectionTime & "#"
                mstrUniqueInspectionName = mstrUniqueInspectionName & " at " & Format(CDate(inspectionTime), "hh:mm tt")
            End If

            ' A static cursor again, so RecordCount below is a true count.
            rs.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            If rs.RecordCount > 0 Then
                strMessage = "Duplicate Inspection Found: " & mstrUniqueInspectionName & "."
                intResult = 0

                ' The branches mirror the lateral finder: skip gives 0, overwrite gives the first
                ' matching InspectionID, and import gives -1.
                If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                    strMessage = strMessage & " Inspection skipped."
                    intResult = 0
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                    strMessage = strMessage & " Overwrite inspection."
                    intResult = rs.Fields("InspectionID").Value
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                    strMessage = strMessage & " Allow duplicate."
                    intResult = -1
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then
                    'handle this occurrence
                    Dim dupeHandler As New DuplicateHandler
                    dupeHandler.InspectionID = mstrUniqueInspectionName
                    dupeHandler.InspectionType = DuplicateHandler.InspectionTypes.itMainline
                    dupeHandler.ShowDialog()

                    ' Only an explicit overwrite or import choice avoids skipping; any other
                    ' dialog result leaves intResult at 0.
                    Select Case dupeHandler.DuplicateBehavior
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeOverwrite
                            intResult = rs.Fields("InspectionID").Value
                            strMessage = strMessage & " Overwrite inspection."
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeImport
                            intResult = -1
                            strMessage = strMessage & " Allow duplicate."
                        Case Else
                            strMessage = strMessage & " Inspection skipped."
                            intResult = 0
                    End Select

                    If dupeHandler.chkApplyAll.Checked Then
                        mdupeBehavior = dupeHandler.DuplicateBehavior
                    End If

                    dupeHandler.Close()
                End If

                mExportLog.WriteLine(strMessage)
                ' This is the single point where the duplicate path sets the return value, after
                ' the log line has been written.
                NASSCODuplicatePipeInspectionFind = intResult

            Else
                'no duplicate, return success result
                NASSCODuplicatePipeInspectionFind = -1

            End If

        Catch ex As Exception
            NASSCODuplicatePipeInspectionFind = 0
        Finally
            If Not rs Is Nothing Then
                If rs.State = ADOR.ObjectStateEnum.adStateOpen Then rs.Close()
                rs = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Differs from the two pipe finders in three ways. It queries mconMACP rather than mconPLACP,
    ''' puts strDate into the query as passed without NASSCODateUnformat, and keeps the display name
    ''' in a local rather than a class field. Returns follow the same -1 / 0 / InspectionID
    ''' convention.
    ''' </summary>
    Private Function NASSCODuplicateMHFind(ByVal strMH As String, ByVal strDate As String, ByVal strTime As String) As Long
        'Routine checks for duplicate inspections in the database
        'Returns the ID of any duplicate record found, otherwise returns 0
        Dim rs As ADOR.Recordset = Nothing  'ADO recordset to look for duplicate values
        Try
            Dim strSQL As String
            Dim strMessage As String
            Dim strUniqueInspectionName As String

            strSQL = "SELECT * FROM MH_Inspections WHERE Manhole_Number = '" & strMH.Replace("'", "''") & "'"
            strSQL = strSQL & " AND Date = #" & strDate & "#"       'just a prep
            ' The display date uses day, abbreviated month and four-digit year. CDate throws on an
            ' unparseable date, which sends control to the Catch and returns 0.
            strUniqueInspectionName = strMH & " on " & Format(CDate(strDate), "dd-MMM-yyyy")
            If Len(strTime) > 0 Then
                strSQL = strSQL & " AND Time = #" & strTime & "#"
                strUniqueInspectionName = strUniqueInspectionName & " at " & Format(CDate(strTime), "hh:mm tt")
            End If
            ' The recordset is created only after the SQL and name are built, so a CDate failure
            ' above leaves rs Nothing and the Finally block skips it.
            rs = New ADOR.Recordset
            rs.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            ' The duplicate handling below matches the pipe finders branch for branch, using the
            ' manhole inspection type for the dialog.
            If rs.RecordCount > 0 Then
                strMessage = "Duplicate Inspection Found: " & strUniqueInspectionName & "."
                NASSCODuplicateMHFind = 0

                If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                    strMessage = strMessage & " Inspection skipped."
                    NASSCODuplicateMHFind = 0
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                    strMessage = strMessage & " Overwrite inspection."
                    NASSCODuplicateMHFind = rs.Fields("InspectionID").Value
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                    strMessage = strMessage & " Allow duplicate."
                    NASSCODuplicateMHFind = -1
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then
                    'handle this occurrence
                    Dim dupeHandler As New DuplicateHandler
                    dupeHandler.InspectionID = strUniqueInspectionName
                    dupeHandler.InspectionType = DuplicateHandler.InspectionTypes.itManhole
                    dupeHandler.ShowDialog()

                    Select Case dupeHandler.DuplicateBehavior
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeOverwrite
                            NASSCODuplicateMHFind = rs.Fields("InspectionID").Value
                            strMessage = strMessage & " Overwrite inspection."
                        Case DuplicateHandler.DuplicateBehaviorConstants.dupeImport
                            NASSCODuplicateMHFind = -1
                            strMessage = strMessage & " Allow duplicate."
                        Case Else
                            strMessage = strMessage & " Inspection skipped."
                            NASSCODuplicateMHFind = 0
                    End Select

                    ' An apply-all choice made here also changes the behaviour the lateral and
                    ' mainline finders see, because mdupeBehavior is shared.
                    If dupeHandler.chkApplyAll.Checked Then
                        mdupeBehavior = dupeHandler.DuplicateBehavior
                    End If

                    dupeHandler.Close()
                End If

                mExportLog.WriteLine(strMessage)

            Else
                'no duplicate, return success result
                NASSCODuplicateMHFind = -1

            End If

        Catch ex As Exception
            NASSCODuplicateMHFind = 0
        Finally
            If Not rs Is Nothing Then
                ' Closing a recordset that never opened would raise again inside Finally.
                If rs.State = ADOR.ObjectStateEnum.adStateOpen Then rs.Close()
                rs = Nothing
            End If
        End Try

    End Function
#End Region

#Region "Utility Functions"
    ''' <summary>
    ''' Looks for the empty template in order: application folder, the VelviRix folder under Common
    ''' Program Files, then the folder from the registry. Version matching is exact Single equality,
    ''' so callers must pass the same literal, e.g. 4.2F; an unlisted version leaves the file name
    ''' empty.
    ''' </summary>
    Public Function EmptyExchangeFile(ByVal MACP As Boolean, ByVal version As Single) As String
        'returns the full path of an empty exchange file (MACP or PACP depending on the passed value.
        Dim strEmptyFile As String = ""
        If MACP = True Then
            Select Case version
                Case 2.2F
                Case 4.2F
                    strEmptyFile = "MACPv425.src"
                Case 4.3F
                    strEmptyFile = "MACPv432.src"
                Case 4.4F
                    strEmptyFile = "MACPv440.src"
                Case 6.0F
                    strEmptyFile = "MACPv605.src"

            End Select

            ' The application folder is tried first; each later candidate is tried only when the
            ' previous path does not exist.
            EmptyExchangeFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, strEmptyFile)
            If System.IO.File.Exists(EmptyExchangeFile) = False Then
                EmptyExchangeFile = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "VelviRix\" & strEmptyFile)
                If System.IO.File.Exists(EmptyExchangeFile) = False Then
                    Try
                        ' The MACP registry value holds a file path, so only its folder is kept.
                        ' The PACP value below is already a folder. If the read or combine fails,
                        ' the Catch keeps the Common Program Files candidate as the result.
                        Dim strMACPPath As String = GetRegValueM("MACPExchangeFile", System.TypeCode.String)
                        Dim strFolder As String = System.IO.Path.GetDirectoryName(strMACPPath)
                        EmptyExchangeFile = System.IO.Path.Combine(strFolder, strEmptyFile)
                    Catch ex As Exception

                    End Try
                End If
            End If

        Else    'PACP empty file
            Select Case version
                Case 2.2F
                    strEmptyFile = "PACPExchangev22.src"
                ' Versions 4.1 and 4.2 share one PACP template.
                Case 4.2F, 4.1F
                    strEmptyFile = "PACPv420.src"
                Case 4.3F
                    strEmptyFile = "PACPv432.src"
                Case 4.4F
                    ' From 4.4 onward one template serves both PACP and LACP.
                    strEmptyFile = "PACP_LACPv442.src"
                Case 6.0F
                    strEmptyFile = "PACP_LACPv602.src"
            End Select

            EmptyExchangeFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, strEmptyFile)
            If System.IO.File.Exists(EmptyExchangeFile) = False Then
                EmptyExchangeFile = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "VelviRix\" & strEmptyFile)

                If System.IO.File.Exists(EmptyExchangeFile) = False Then
                    Try
                        Dim strPACPPath As String = GetRegValueM("PACPExchangeFolder", System.TypeCode.String)
                        ' The registry-derived path is returned without an existence check. Only
                        ' the message below reports a missing file.
                        EmptyExchangeFile = System.IO.Path.Combine(strPACPPath, strEmptyFile)
                    Catch ex As Exception

                    End Try
                End If
            End If

        End If

        ' The message appears only when importing and the chosen file is missing. When exporting,
        ' a missing template is returned silently.
        If Not (System.IO.File.Exists(EmptyExchangeFile) OrElse mbolImporting = False) Then
            Dim strMessage As String = "Importing requires empty NASSCO Exchange files for data validation.  Exchange file compliance cannot be established."
            strMessage = strMessage & vbCrLf & "Expected file location: " & EmptyExchangeFile

            MsgBox(strMessage, MsgBoxStyle.Critical, "Missing File")
        End If

    End Function

    ''' <summary>
    ''' Writes a string value under one machine-wide key. Any failure is swallowed, so callers get
    ''' no sign that the value was not stored.
    ''' </summary>
    Private Sub SetRegValueM(ByVal strValueName As String, ByVal strValueData As String)
        Try
            Dim strKeyPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\VelviRix\NASSCO Exchange"
            Microsoft.Win32.Registry.SetValue(strKeyPath, strValueName, strValueData)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the value converted to the requested type. A missing value reads as "", so numeric
    ''' types give 0 through Val and Boolean gives False. Val stops at the first non-numeric
    ''' character, so "12abc" gives 12. CInt rounds half to even, so "2.5" gives 2. A DateTime
    ''' request for a missing value, or any conversion that throws, returns "" instead of the
    ''' requested type, so callers that cast the result must allow for that.
    ''' </summary>
    Private Function GetRegValueM(ByVal strValueName As String, ByVal ReturnType As System.TypeCode) As Object
        'utility routine to safely handle string registry values
        Dim strResult As String
        Dim oResult As Object = ""

        Try
            Dim strKeyPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\VelviRix\NASSCO Exchange"
            ' Registry.GetValue returns Nothing when the key itself is absent and the "" default
            ' when only the value is absent. Len treats both as length 0.
            strResult = Microsoft.Win32.Registry.GetValue(strKeyPath, strValueName, "")

            Select Case ReturnType
                Case TypeCode.Boolean
                    If Len(strResult) = 0 Then
                        oResult = False
                    Else
                        ' CBool accepts "True", "False" or numeric text. Any other text throws and
                        ' yields "".
                        oResult = CBool(strResult)
                    End If
                Case TypeCode.Decimal
                    oResult = CDec(Val(strResult))
                Case TypeCode.Double
                    oResult = CDbl(Val(strResult))
                Case TypeCode.Int16
                    oResult = CShort(Val(strResult))
                Case TypeCode.Int32
                    oResult = CInt(Val(strResult))
                Case TypeCode.Int64
                    oResult = CLng(Val(strResult))
                Case TypeCode.UInt16
                    oResult = CUShort(Val(strResult))
                Case TypeCode.UInt32
                    oResult = CUInt(Val(strResult))
                Case TypeCode.UInt64
                    oResult = CULng(Val(strResult))
                Case TypeCode.Single
                    oResult = CSng(Val(strResult))
                Case TypeCode.DateTime
                    oResult = CDate(strResult)
                Case Else
                    'should just be strings
                    oResult = strResult
            End Select

        Catch ex As Exception
            oResult = ""
        End Try

        Return oResult
    End Function
#End Region

#Region "Initialization and Form Activities"
    ''' <summary>
    ''' Shows a save dialog when exporting and an open dialog when importing, for the MACP or the
    ''' PACP/LACP file path. The stored path changes only on OK, so cancelling keeps the previous
    ''' path.
    ''' </summary>
    Private Sub ChooseNASSCOFile(ByVal MACP As Boolean, ByVal Exporting As Boolean)
        If MACP Then
            If Exporting Then
                Dim saveFileDialog2 As New SaveFileDialog
                With saveFileDialog2
                    .Title = "Save MACP File As…"
                    .Filter = "MACP Exchange File (*.mdb)|*.mdb"
                    .FileName = ""
                    .CheckFileExists = False
                    ' Export allows a file name that does not exist yet and raises no overwrite
                    ' prompt when an existing file is picked.
                    .OverwritePrompt = False
                    Try
                        ' GetDirectoryName can throw on an unusable stored path. The Try lets the
                        ' dialog open in its default folder instead.
                        .InitialDirectory = System.IO.Path.GetDirectoryName(mstrMACPFilePath)
                    Catch ex As Exception

                    End Try
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        mstrMACPFilePath = .FileName
                    End If
                    .Dispose()
                End With
            Else    'MACP importing
                Dim openFileDialog2 As New OpenFileDialog
                With openFileDialog2
                    .Title = "Locate MACP Exchange File"
                    .Filter = "MACP Exchange File (*.mdb)|*.mdb"
                    .FileName = ""
                    ' Importing requires the chosen file to exist, so the dialog itself rejects a
                    ' typed name that is not on disk.
                    .CheckFileExists = True
                    .InitialDirectory = System.IO.Path.GetDirectoryName(mstrMACPFilePath)
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        mstrMACPFilePath = .FileName
                    End If
                    .Dispose()
                End With
            End If
        Else    'PACP / LACP
            If Exporting Then
                Dim saveFileDialog2 As New SaveFileDialog
                With saveFileDialog2
                    .Title = "Save PACP/LACP File As…"
                    .Filter = "PACP/LACP Exchange File (*.mdb)|*.mdb"
                    .FileName = ""
                    .CheckFileExists = False
                    .OverwritePrompt = False
                    Try
                        .InitialDirectory = System.IO.Path.GetDirectoryName(mstrPLACPFilePath)
                    Catch ex As Exception

                    End Try
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        mstrPLACPFilePath = .FileName
                    End If
                    .Dispose()
                End With
            Else    'PACP / LACP Importing
                Dim openFileDialog2 As New OpenFileDialog
                With openFileDialog2
                    .Title = "Locate PACP/LACP Exchange File"
                    .Filter = "PACP/LACP Exchange File (*.mdb)|*.mdb"
                    .FileName = ""
                    .CheckFileExists = True
                    Try
                        .InitialDirectory = System.IO.Path.GetDirectoryName(mstrPLACPFilePath)
                    Catch ex As Exception

                    End Try
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        mstrPLACPFilePath = .FileName
                    End If
                    .Dispose()
                End With


            End If

        End If
    End Sub

#End Region

#Region "Image Handling"
    ''' <summary>
    ''' For one condition row, reads the matching media rows, resolves each image file through
    ''' several path fallbacks, and moves, copies or leaves it according to m_mediaHandling. It then
    ''' adds one Attachments row per image, linked to the PT inspection and detail. Errors go to
    ''' ErrorRoutine, which logs known cases and asks Abort, Retry or Ignore for the rest.
    ''' </summary>
    Private Sub PLACPConditionImageImport(ByVal rsPipeConditions As ADOR.Recordset, ByVal DetailID As Long, ByVal PTInspectionID As Long, ByVal bLateral As Boolean, ByVal bolRelative As Boolean)
        'OBSOLETE:  NASSCO no longer supports storage of image information in PAC/LACP databases.
        On Error GoTo ErrorRoutine
        ' Version 2.2 and anything lower have no media table, so the routine returns before any
        ' query.
        If msngNASSCOFileVersion <= 2.2F Then Exit Sub     'PACP 2.2 had no image list

        Dim strImageName As String
        Dim strImagePath As String
        Dim strNewPath As String
        Dim strToImage As String
        Dim strErrorMessage As String
        Dim strSQL As String
        Dim rs As ADOR.Recordset
        Dim rsConditions As ADOR.Recordset
        Dim strLinkField As String

        ' The image-name column name is resolved once through PACPFieldNormalize and reused for
        ' every media row.
        strImageName = PACPFieldNormalize("Image Reference")

        'locate the relevant images
        If bLateral Then
            strSQL = "SELECT * FROM LACP_Media_Conditions WHERE ConditionID = " & rsPipeConditions.Fields("ConditionID").Value.ToString
            ' Lateral attachments link through ConnectionID and mainline ones through RunID. Both
            ' receive PTInspectionID.
            strLinkField = "ConnectionID"
        Else
            strSQL = "SELECT * FROM Media_Conditions WHERE ConditionID = " & rsPipeConditions.Fields("ConditionID").Value.ToString
            strLinkField = "RunID"
        End If
        rsConditions = New ADOR.Recordset
        rsConditions.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        If rsConditions.RecordCount > 0 Then
            rs = New ADOR.Recordset
            ' Keyset and pessimistic locking on the destination connection allow AddNew and Update
            ' on Attachments.
            rs.Open("SELECT * FROM Attachments", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

            Do While Not rsConditions.EOF
                ' A media row with a null or empty image name adds no attachment row.
                If Not IsDBNull(rsConditions.Fields(strImageName).Value) Then
                    If rsConditions.Fields(strImageName).Value.ToString.Length > 0 Then
                        With rs
                            .AddNew()
                            ' The first candidate is Image_Path joined with the name, or the bare
                            ' name when Image_Path is null.
                            If Not IsDBNull(rsConditions.Fields("Image_Path").Value) Then
                                strImagePath = System.IO.Path.Combine(rsConditions.Fields("Image_Path").Value.ToString, rsConditions.Fields(strImageName).Value.ToString)
                            Else
                                strImagePath = rsConditions.Fields(strImageName).Value.ToString
                            End If

                            ' The second candidate is the name placed in the exchange file's own
                            ' folder.
                            If System.IO.File.Exists(strImagePath) = False Then
                                'full path not found, reconstruct path using DB picklist path and file name
                                strImagePath = System.IO.Path.GetFullPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mstrPLACPFilePath), rsConditions.Fields(strImageName).Value.ToString))
                            Else
                                strImagePath = System.IO.Path.GetFullPath(strImagePath)
                            End If

                            If System.IO.File.Exists(strImagePath) = False Then
                                If Not IsDBNull(rsConditions.Fields("Image_Path").Value) AndAlso rsConditions.Fields("Image_Path").Value.ToString.Length > 0 Then
                                    ' IsPathRooted is true for "\Images", so a leading single
                                    ' backslash is tested first and treated as relative to the
                                    ' exchange file folder; "\\" UNC paths are excluded. Example:
                                    ' exchange file C:\Data\x.mdb, Image_Path \Images and name
                                    ' a.jpg give C:\Data\Images\a.jpg.
                                    If rsConditions.Fields("Image_Path").Value.ToString.StartsWith("\") And rsConditions.Fields("Image_Path").Value.ToString.StartsWith("\\") = False Then
                                        'relative path
                                        strImagePath = System.IO.Path.GetDirectoryName(mstrPLACPFilePath) & rsConditions.Fields("Image_Path").Value.ToString
                                        strImagePath = System.IO.Path.Combine(strImagePath, rsConditions.Fields(strImageName).Value.ToString)
                                    ElseIf System.IO.Path.IsPathRooted(rsConditions.Fields("Image_Path").Value.ToString) Then
                                        strImagePath = System.IO.Path.Combine(rsConditions.Fields("Image_Path").Value.ToString, rsConditions.Fields(strImageName).Value.ToString)
                                    Else
                                        ' Any other relative Image_Path, such as Images\Sub, is
                                        ' resolved against the exchange file folder.
                                        strNewPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mstrPLACPFilePath), rsConditions.Fields("Image_Path").Value.ToString)
                                        strImagePath = System.IO.Path.Combine(strNewPath, rsConditions.Fields(strImageName).Value.ToString)
                                        strImagePath = System.IO.Path.GetFullPath(strImagePath)
                                    End If
                                End If
                            End If

                            ' Normalising collapses ".." segments, so the containment check and
                            ' the file operations see one canonical path.
                            strImagePath = System.IO.Path.GetFullPath(strImagePath)
                            'MACP snaps get imported in the field
                            If System.IO.Directory.Exists(mstrSnapshotArchiveFolder) Then
                                ' The stored name may contain folders or "..". IsPathInFolder
                                ' rejects a target that resolves outside the archive folder; for
                                ' example, ..\x.jpg is skipped and FileLocation stays unset.
                                strToImage = System.IO.Path.Combine(mstrSnapshotArchiveFolder, rsConditions.Fields(strImageName).Value.ToString)
                                If IsPathInFolder(strToImage, mstrSnapshotArchiveFolder) AndAlso System.IO.File.Exists(strImagePath) = True Then
                                    'copy the image to the media folder
                                    If System.IO.Directory.Exists(mstrSnapshotArchiveFolder) Then
                                        If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                            ' Move gives up the source file, so a failed import
                                            ' leaves the image only in the archive folder.
                                            System.IO.File.Move(strImagePath, strToImage)
                                            rs.Fields("FileLocation").Value = mstrSnapshotArchiveFolder
                                        ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                            ' Copy never overwrites: an existing target is renamed
                                            ' by FindUniqueName, and Copy is called with overwrite
                                            ' False.
                                            If System.IO.File.Exists(strToImage) Then
                                                strToImage = FindUniqueName(strToImage)
                                            End If
                                            System.IO.File.Copy(strImagePath, strToImage, False)
                                            rs.Fields("FileLocation").Value = mstrSnapshotArchiveFolder
                                        ElseIf m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                                            rs.Fields("FileLocation").Value = System.IO.Path.GetDirectoryName(strImagePath)
                                        End If
                                    End If
                                End If
                            ElseIf System.IO.File.Exists(strImagePath) Then
                                rs.Fields("FileLocation").Value = System.IO.Path.GetDirectoryName(strImagePath)
                            End If

                            rs.Fields("Filename").Value = rsConditions.Fields(strImageName).Value
                            rs.Fields(strLinkField).Value = PTInspectionID
                            rs.Fields("DetailID").Value = DetailID
                            ' The attachment's Location is the condition's Distance, so each image
                            ' is placed at its defect position.
                            rs.Fields("Location").Value = rsPipeConditions.Fields("Distance").Value

                            ' In relative mode the folder and file name are made relative to the
                            ' PT file's folder, and only the folder part is stored back.
                            If bolRelative Then
                                If IsDBNull(rs.Fields("FileLocation").Value) = False Then
                                    If rs.Fields("FileLocation").Value.ToString.Length > 0 Then
                                        rs.Fields("FileLocation").Value = System.IO.Path.GetDirectoryName(PathRelative(System.IO.Path.GetDirectoryName(mstrPTFilePath), System.IO.Path.Combine(rs.Fields("FileLocation").Value.ToString, rs.Fields("Filename").Value.ToString)))
                                    End If
                                End If
                            End If

                            ' Each attachment row is committed on its own, so rows saved before a
                            ' later error remain.
                            .Update()
                        End With
                    End If
                End If

                rsConditions.MoveNext()
            Loop
            rs.Close()
            rsConditions.Close()
        End If
        rs = Nothing
        rsConditions = Nothing
        Exit Sub

ErrorRoutine:
        Select Case Err.Number
            ' After logging, Resume Next continues with the next statement, so the row is still
            ' completed and updated without a new location.
            Case 70
                mImportLog.WriteLine("Error copying " & strImagePath & " to " & mstrSnapshotArchiveFolder & ". " & Err.Description)
                Resume Next
            Case 57, 58
                'file already exists in export location
                mImportLog.WriteLine("The file " & strToImage & " already exists.  The import process does not overwrite existing image files.")
                Resume Next
            Case Else
                strErrorMessage = "Error " & Err.Number & ": " & Err.Description & vbCrLf & "in PLACPConditionImageImport." & vbCrLf & "The error occured at line: " & Erl()
                ' The cursor is reset so the message box does not appear under a busy cursor.
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                Select Case MessageBox.Show(strErrorMessage, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case Windows.Forms.DialogResult.Abort
                        If Not rs Is Nothing Then
                            If rs.State = ADOR.ObjectStateEnum.adStateOpen Then
                                ' A pending AddNew is cancelled before closing, so Abort does not
                                ' save a half-filled attachment row.
                                If rs.EditMode <> ADOR.EditModeEnum.adEditNone Then rs.CancelUpdate()
                                rs.Close()
                            End If
                        End If
                        If Not rsConditions Is Nothing Then
                            If rsConditions.State = ADOR.ObjectStateEnum.adStateOpen Then rsConditions.Close()
                        End If
                        Exit Sub
                    Case Windows.Forms.DialogResult.Ignore
                        ' Ignore skips the failing statement and carries on with the rest of the
                        ' row and loop.
                        Resume Next
                    Case Windows.Forms.DialogResult.Retry
                        ' Retry runs the failing statement again; Abort closes the recordsets
                        ' before leaving the sub.
                        Resume
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Appends _1, _2 and so on before the extension until no file of that name exists. Example:
    ''' with photo.jpg and photo_1.jpg both present, it returns photo_2.jpg. Only files are checked,
    ''' not folders.
    ''' </summary>
    Private Function FindUniqueName(ByVal path As String) As String
        Dim i As Integer = 1
        Dim sndFile As String
        Dim sdir As String

        Dim sName As String = IO.Path.GetFileNameWithoutExtension(path)
        Dim sExt As String = IO.Path.GetExtension(path)
        sdir = IO.Path.GetDirectoryName(path)
        Do While IO.File.Exists(path)
            sndFile = sName & "_" & i.ToString & sExt
            path = IO.Path.Combine(sdir, sndFile)
            i = i + 1
        Loop
        Return path
    End Function

    Private Function IsPathInFolder(ByVal path As String, ByVal folder As String) As Boolean
        ' Trailing separators are trimmed and exactly one is appended, so the base C:\Archive\
        ' does not match C:\Archive2\x.jpg. The folder itself is not counted as inside.
        Dim strBase As String = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        ' The comparison ignores case, as Windows paths do, so C:\ARCHIVE\a.jpg matches the base
        ' c:\archive\.
        Return IO.Path.GetFullPath(path).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

End Class
End Namespace
