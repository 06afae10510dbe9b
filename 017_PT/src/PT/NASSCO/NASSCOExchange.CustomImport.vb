' Imports data from NASSCO inspection databases into the PT database. Condition images from the
' MACP source become rows in the PT Attachments table, and their files are moved, copied or left
' in place. Custom field values from the PLACP/LACP and MACP source tables are written onto the
' current row of the matching PT recordset (mrsPTRuns, mrsPTLatInspections or mrsPTMHInspections),
' converted to suit each target column's ADO type. The duplicate finders look for an existing run,
' lateral or manhole inspection and return 0 to skip, an existing ID to overwrite, or -1 to import
' as new. Each finder also sets mstrUniqueInspectionName, which its prompts use. All of these
' members share the class's connections, the import log and the media and duplicate settings.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

#Region "Imports Statements"

Imports NASSCOUtility.ModMain
Imports NASSCOUtility.ModFunctions
Imports System.IO
Imports System.Collections.Generic

#End Region

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

    'Objects for transferring data

    'custom field lists

#Region "Custom PACP Data Import"

    ''' <summary>
    ''' Adds one Attachments row to PT for each MH_Conditions_Media row of this condition that has a
    ''' non-empty Image_Reference. Each row gets RunID from lngPTInspectionID, DetailID from
    ''' lngDetailID and Location from the condition's Distance. A row is saved even when the source
    ''' file or the archive folder is missing; in that case FileLocation is simply not set.
    ''' </summary>
    Private Sub MACPConditionImageImport( _
        ByVal rsMACPConditions As ADOR.Recordset, _
        ByVal lngDetailID As Long, _
        ByVal lngPTInspectionID As Long)

        On Error GoTo ErrHandler

        Dim sSourceFile As String
        Dim sDestinationFile As String
        Dim rsMedia As ADOR.Recordset
        Dim rsPTMediaRef As ADOR.Recordset
        Dim strSQL As String
        Dim sError As String

        Dim sFilename As String
        Dim sImageField As String

        sImageField = PACPFieldNormalize("Image Reference")

        ' rsMACPConditions must already be positioned on the condition being imported, because its
        ' ConditionID is concatenated straight into the query text.
        strSQL = "SELECT * FROM MH_Conditions_Media WHERE ConditionID = " & rsMACPConditions.Fields("ConditionID").Value.ToString

        rsPTMediaRef = New ADOR.Recordset
        With rsPTMediaRef
            .Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            ' The static cursor gives a real RecordCount, so the Attachments table is opened only
            ' when there is at least one media row. The keyset cursor with pessimistic locking is
            ' what allows AddNew and Update on it.
            If .RecordCount > 0 Then
                rsMedia = New ADOR.Recordset
                rsMedia.Open("SELECT * FROM Attachments", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                Do While Not .EOF
                    If Not IsDBNull(.Fields("Image_Reference").Value) Then

                        If Not String.IsNullOrEmpty(.Fields("Image_Reference").Value.ToString) Then
                            'IMPORT ASSOCIATED MEDIA
                            sFilename = .Fields("Image_Reference").Value.ToString
                            ' A single leading backslash is stripped, so "\img\a.jpg" becomes
                            ' "img\a.jpg". Path.Combine would otherwise treat the rooted name as
                            ' absolute and ignore the folder. A UNC name starting with "\\" is
                            ' left whole.
                            If sFilename.StartsWith("\") And Not sFilename.StartsWith("\\") Then     'trim leading backslash if present
                                sFilename = sFilename.Substring(1, sFilename.Length - 1)
                            End If

                            With rsMedia
                                .AddNew()
                                ' If the media row gives no Image_Path, the image is looked for in
                                ' the folder that contains the MACP file itself.
                                If IsDBNull(rsPTMediaRef.Fields("Image_Path").Value) Then
                                    sSourceFile = Path.Combine(Path.GetDirectoryName(mstrMACPFilePath), sFilename)
                                Else
                                    sSourceFile = Path.Combine(rsPTMediaRef.Fields("Image_Path").Value.ToString(), sFilename)
                                End If
                                ' The destination keeps any subfolder in the reference, so
                                ' "sub\a.jpg" goes to the archive folder's "sub" subfolder. A
                                ' reference such as "..\a.jpg" resolves outside the archive and is
                                ' rejected by PathIsInsideFolder.
                                sDestinationFile = Path.Combine(mstrSnapshotArchiveFolder, sFilename)

                                .Fields("Filename").Value = sFilename
                                ' File handling runs only when both the source file and the
                                ' archive folder exist; otherwise the row keeps just Filename and
                                ' the link fields.
                                If File.Exists(sSourceFile) Then
                                    If Directory.Exists(mstrSnapshotArchiveFolder) Then
                                        If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                            If PathIsInsideFolder(sDestinationFile, mstrSnapshotArchiveFolder) Then
                                                File.Move(sSourceFile, sDestinationFile)
                                                .Fields("FileLocation").Value = mstrSnapshotArchiveFolder
                                            Else
                                                mImportLog.WriteLine("The image reference " & sFilename & " does not lie inside " & mstrSnapshotArchiveFolder & "; the file has not been moved.")
                                            End If
                                        ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                            If PathIsInsideFolder(sDestinationFile, mstrSnapshotArchiveFolder) Then
                                                ' Passing False means an existing destination file
                                                ' is never overwritten; that failure reaches the
                                                ' handler.
                                                File.Copy(sSourceFile, sDestinationFile, False)
                                                .Fields("FileLocation").Value = mstrSnapshotArchiveFolder
                                            Else
                                                mImportLog.WriteLine("The image reference " & sFilename & " does not lie inside " & mstrSnapshotArchiveFolder & "; the file has not been copied.")
                                            End If
                                        ElseIf m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                                            ' In leave mode the file stays where it is and its own
                                            ' folder is recorded. Any other m_mediaHandling value
                                            ' leaves FileLocation unset.
                                            .Fields("FileLocation").Value = Path.GetDirectoryName(sSourceFile)
                                        End If
                                    End If
                                End If
                                .Fields("RunID").Value = lngPTInspectionID
                                .Fields("DetailID").Value = lngDetailID
                                .Fields("Location").Value = rsMACPConditions.Fields("Distance").Value
                                .Update()
                            End With
                        End If
                    End If
                    ' The inner With block has ended, so this advances rsPTMediaRef, the media
                    ' list, not the Attachments recordset.
                    .MoveNext()
                Loop
                rsMedia.Close()
            End If
            .Close()
        End With
        rsPTMediaRef = Nothing
        rsMedia = Nothing

        Exit Sub

ErrHandler:

        ' Errors 70 and 58 are logged, and Resume Next continues with the statement after the one
        ' that failed, so the import goes on. Any other error asks the user: Retry re-runs the
        ' failing statement, Ignore skips it, and Abort closes whichever recordsets are still open
        ' and leaves.
        Select Case Err.Number

            Case 70 'file in use by another user?
                'don't stop
                mImportLog.WriteLine("Error copying " & sSourceFile & " to " & mstrSnapshotArchiveFolder & ". " & Err.Description)
                Resume Next

            Case 58 'desintation file already exists
                mImportLog.WriteLine("The file " & sDestinationFile & " already exists.  The import process does not overwrite existing image files.")
                Resume Next

            Case Else

                sError = "Error " & CStr(Err.Number) & ": " & Err.Description
                sError = sError & vbCrLf & "in PACPExportGrade.frmPACPExport.PACPImageImport."
                sError = sError & _
                    vbCrLf & "The error occured at line: " & _
                    CStr(Erl())
                Cursor.Current = Cursors.Default
                Select Case MessageBox.Show(sError, _
                                            "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, _
                                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    Case DialogResult.Abort
                        If rsMedia IsNot Nothing AndAlso rsMedia.State <> ADOR.ObjectStateEnum.adStateClosed Then rsMedia.Close()
                        If rsPTMediaRef IsNot Nothing AndAlso rsPTMediaRef.State <> ADOR.ObjectStateEnum.adStateClosed Then rsPTMediaRef.Close()
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Runs only for NASSCO files newer than version 2.2. It copies the single custom-field row of
    ''' one inspection onto the current row of either the lateral or the pipe inspection recordset.
    ''' The dictionary keys are source column names and its values are PT column names. Nothing is
    ''' written if the source has zero rows or more than one. The values are assigned but Update is
    ''' not called here.
    ''' </summary>
    Private Sub PLACPCustomImport( _
        ByVal InspectionID As Long, _
           ByVal bLateral As Boolean)

        On Error GoTo ErrHandler

        Dim rsPLACPCustom As ADOR.Recordset
        Dim rsPTTable As ADOR.Recordset
        Dim strSQL As String

        Dim mdictCustomFields As Generic.Dictionary(Of String, String)
        Dim FieldKey As String
        Dim PTField As String
        Dim strError As String

        ' For example, a version of 2.2 exits here and 3.0 proceeds.
        If Not Me.msngNASSCOFileVersion > 2.2F Then Exit Sub

        rsPTTable = New ADOR.Recordset
100:    rsPLACPCustom = New ADOR.Recordset

        ' bLateral decides the source table, the target recordset and the field map together, so
        ' the three always belong to the same inspection kind.
        If bLateral Then

            strSQL = "SELECT * FROM LACP_Custom_Fields WHERE InspectionID = " & InspectionID
            rsPTTable = mrsPTLatInspections
            mdictCustomFields = Me.mdictCustomLACPFields

        Else

            strSQL = "SELECT * FROM Custom_Fields WHERE InspectionID = " & InspectionID
            rsPTTable = mrsPTRuns
            mdictCustomFields = Me.mdictCustomPACPFields

        End If

110:    rsPLACPCustom.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

115:    If rsPLACPCustom.RecordCount = 1 Then

120:        For Each FieldKey In mdictCustomFields.Keys

125:            PTField = mdictCustomFields.Item(FieldKey)

130:            Select Case rsPTTable.Fields(PTField).Type

                    ' Text values are cut to the target column's DefinedSize and the cut is
                    ' logged. With a size of 10, a 14-character value stores its first 10
                    ' characters. A null source value is skipped, so the existing target value
                    ' stays.
                    Case ADOR.DataTypeEnum.adChar, ADOR.DataTypeEnum.adVarChar, ADOR.DataTypeEnum.adVarWChar, ADOR.DataTypeEnum.adWChar

134:                    If Not IsDBNull(rsPLACPCustom.Fields(FieldKey).Value) Then

135:                        rsPTTable.Fields(PTField).Value = Left(rsPLACPCustom.Fields(FieldKey).Value.ToString, rsPTTable.Fields(PTField).DefinedSize)

140:                        If Len(rsPLACPCustom.Fields(FieldKey).Value) > rsPTTable.Fields(PTField).DefinedSize Then


145:                            mImportLog.WriteLine(PTField & " is limited to " & CStr(rsPTTable.Fields(PTField).DefinedSize) & " characters; the value [" & rsPLACPCustom.Fields(FieldKey).Value.ToString & "] has been truncated.")

                            End If
                        End If
150:
                    ' Date and time targets receive the source Field without any conversion.
                    Case ADOR.DataTypeEnum.adDate, ADOR.DataTypeEnum.adDBDate, ADOR.DataTypeEnum.adDBTime


155:                    rsPTTable.Fields(PTField).Value = rsPLACPCustom.Fields(FieldKey)

160:
                    ' Boolean and tiny-integer targets are set through CBool. A value that cannot
                    ' convert goes to the error handler.
                    Case ADOR.DataTypeEnum.adBoolean, ADOR.DataTypeEnum.adTinyInt

165:                    rsPTTable.Fields(PTField).Value = CBool(rsPLACPCustom.Fields(FieldKey).Value)

170:
                    ' All other target types are treated as numeric. A null source value fails
                    ' IsNumeric, so it is logged, and its ToString appears as empty in the
                    ' message.
                    Case Else

175:                    If IsNumeric(rsPLACPCustom.Fields(FieldKey).Value) Then


180:                        rsPTTable.Fields(PTField).Value = rsPLACPCustom.Fields(FieldKey).Value

                        Else

185:                        mImportLog.WriteLine(PTField & " is defined as numeric; the value " & rsPLACPCustom.Fields(FieldKey).Value.ToString & " cannot be imported.")

                        End If

                End Select

            Next

        End If

        If rsPLACPCustom.State <> ADOR.ObjectStateEnum.adStateClosed Then rsPLACPCustom.Close()

        Exit Sub

ErrHandler:

190:    Select Case Err.Number

            ' Errors 94, 3265 and -2147217887 are skipped silently with Resume Next. 3265 covers a
            ' mapped column that is missing from either recordset. The Exit Sub after each Resume
            ' Next is never reached. Other errors ask the user to abort, retry or ignore.
            Case 94 'invalid use of null
195:            Resume Next
200:            Exit Sub
            Case 3265 'item not found in this collection
205:            Resume Next
210:            Exit Sub
            Case -2147217887 'already exists in collection
215:            Resume Next
220:            Exit Sub
            Case Else

225:            strError = "Error " & CStr(Err.Number) & ": " & Err.Description
                strError = strError & vbCrLf & "in PLACPCustomImport"
                strError = strError & _
                    vbCrLf & "The error occured at line: " & _
                    CStr(Erl())
                Cursor.Current = Cursors.Default
                Select Case MessageBox.Show(strError, _
                                            "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, _
                                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Copies the single MH_Custom_Fields row of one manhole inspection onto the current row of
    ''' mrsPTMHInspections, following mdictCustomMACPFields. Target names have their spaces replaced
    ''' with underscores. Columns that FieldExists rejects are skipped without an error. Zero or
    ''' several source rows mean nothing is written, and Update is not called here.
    ''' </summary>
    Private Sub MACPCustomImport(ByVal lngInspectionID As Long)

        On Error GoTo ErrHandler

        Dim rsMACPCustom As ADOR.Recordset
        Dim strSQL As String
        Dim strField As String
        Dim strError As String

        'get custom field data 
100:    rsMACPCustom = New ADOR.Recordset

105:    strSQL = "SELECT * FROM MH_Custom_Fields WHERE InspectionID = " & lngInspectionID

110:    rsMACPCustom.Open( _
            strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, _
            ADOR.LockTypeEnum.adLockReadOnly)

115:    If rsMACPCustom.RecordCount = 1 Then

120:        For Each key In Me.mdictCustomMACPFields.Keys

125:            strField = Me.mdictCustomMACPFields.Item(key)

                ' For example, "Pipe Owner" becomes "Pipe_Owner".
                strField = strField.Replace(" ", "_")

                If FieldExists(Me.mrsPTMHInspections, strField) Then

130:                Select Case mrsPTMHInspections.Fields(strField).Type

                        ' There is no null check in this branch. A null source's ToString is
                        ' empty, so the target receives an empty string. Longer values are
                        ' truncated to DefinedSize and logged.
                        Case ADOR.DataTypeEnum.adChar, ADOR.DataTypeEnum.adVarChar, ADOR.DataTypeEnum.adVarWChar, ADOR.DataTypeEnum.adWChar

135:                        Me.mrsPTMHInspections.Fields(strField).Value = Left(rsMACPCustom.Fields(key).Value.ToString, Me.mrsPTMHInspections.Fields(strField).DefinedSize)

140:                        If Len(rsMACPCustom.Fields(key).Value) > Me.mrsPTMHInspections.Fields(strField).DefinedSize Then


145:                            Me.mImportLog.WriteLine(strField & " is limited to " & CStr(Me.mrsPTMHInspections.Fields(strField).DefinedSize) & " characters; the value [" & rsMACPCustom.Fields(key).Value.ToString & "] has been truncated.")

                            End If
150:
                        Case ADOR.DataTypeEnum.adDate, ADOR.DataTypeEnum.adDBDate, ADOR.DataTypeEnum.adDBTime

155:                        Me.mrsPTMHInspections.Fields(strField).Value = rsMACPCustom.Fields(key)
160:
                        Case ADOR.DataTypeEnum.adBoolean, ADOR.DataTypeEnum.adTinyInt

165:                        Me.mrsPTMHInspections.Fields(strField).Value = CBool(rsMACPCustom.Fields(key).Value)
170:
                        ' Non-numeric values for numeric targets are logged and not written, so
                        ' the target keeps its previous value.
                        Case Else

175:                        If IsNumeric(rsMACPCustom.Fields(key).Value) Then
180:                            Me.mrsPTMHInspections.Fields(strField).Value = rsMACPCustom.Fields(key).Value
                            Else
185:                            mImportLog.WriteLine(strField & " is defined as numeric; the value " & rsMACPCustom.Fields(key).Value.ToString & " cannot be imported.")
                            End If

                    End Select

                End If
            Next
        End If

        If rsMACPCustom.State <> ADOR.ObjectStateEnum.adStateClosed Then rsMACPCustom.Close()

        Exit Sub

ErrHandler:

190:    Select Case Err.Number

            ' Uses the same silent-skip codes as PLACPCustomImport: Resume Next continues with the
            ' following statement, and anything else prompts the user.
            Case 94 'invalid use of null
195:            Resume Next
200:            Exit Sub
            Case 3265 'item not found in this collection
205:            Resume Next
210:            Exit Sub
            Case -2147217887 'already exists in collection
215:            Resume Next
220:            Exit Sub
            Case Else

                strError = "Error " & CStr(Err.Number) & ": " & Err.Description
                strError = strError & vbCrLf & "in MACPCustomImport"
                strError = strError & _
                    vbCrLf & "The error occured at line: " & _
                    CStr(Erl())
                Cursor.Current = Cursors.Default
                Select Case MessageBox.Show(strError, _
                                            "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, _
                                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Both paths are expanded with GetFullPath before comparing, so ".." segments cannot hide an
    ''' escape from the folder. The trailing separator stops "C:\Archive2\a.jpg" from matching the
    ''' folder "C:\Archive". The comparison ignores case.
    ''' </summary>
    Private Function PathIsInsideFolder(ByVal strPath As String, ByVal strFolder As String) As Boolean
        Dim strBase As String = Path.GetFullPath(strFolder)
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            strBase = strBase & Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(strPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub ReadOnlyRemove(ByVal strFile As String)
        '************************************************************************************************
        'Routine:   ReadOnlyRemove
        'Purpose:   remove the R/O flag from the file to be copied
        'Inputs:    strFile: the file to be modified
        'Outputs:   none
        '************************************************************************************************

        Dim readOnlyFlag As System.IO.FileAttributes

        Dim newAttr As FileAttributes

        readOnlyFlag = System.IO.File.GetAttributes(strFile)

        ' Clears only the ReadOnly bit and keeps the other attributes: ReadOnly plus Archive
        ' becomes Archive alone.
        newAttr = (Not FileAttributes.ReadOnly) And readOnlyFlag

        File.SetAttributes(strFile, newAttr)
    End Sub

   
    ''' <summary>
    ''' Searches Runs for an inspection with the same upstream and downstream manholes and date.
    ''' Time and direction are added as filters only when they are given. Single quotes are doubled
    ''' and "#" is removed so the values fit the query's quoting. When several runs match, only the
    ''' first row's RunID is used.
    ''' </summary>
    Private Function PTDuplicateRunFind( _
           ByVal strUSMH As String, _
           ByVal strDSMH As String, _
           ByVal strDate As String, _
           ByVal strTime As String, _
           ByVal strDirection As String) As Long

        On Error GoTo ErrHandler

        ' These names are used only to build the error message.
        Const cnstMMP As String = "frmPACPExport."
        Const cnstProc As String = "PTDuplicateFind"

        'find out if an Inspection with this matching date time and direction exists in the table
        'return 
        '       0 if skip
        '       0< if overwrite
        '       -1 if import
        'So be afraid of negative numbers in the pipeExportID field

        Dim sSQL As String
        Dim nDuplicateID As Long
        Dim rsST As ADOR.Recordset
        Dim sMsg As String

100:    sSQL = "SELECT * FROM Runs WHERE Upstream_MH = '" & Replace(strUSMH, "'", "''") & "'"

        sSQL = sSQL & " AND Downstream_MH = '" & Replace(strDSMH, "'", "''") & "'"

102:    sSQL = sSQL & " AND Date = #" & Replace(strDate, "#", "") & "#"

        ' The readable name is built together with the filters, so the prompt names exactly the
        ' fields that were matched, e.g. "MH1-MH2 on <date> at <time> [<direction>]".
        mstrUniqueInspectionName = strUSMH & "-" & strDSMH & " on " & strDate
        If Len(strTime) > 0 Then
104:        sSQL = sSQL & " AND Time = #" & Replace(strTime, "#", "") & "#"
            mstrUniqueInspectionName = mstrUniqueInspectionName & " at " & strTime
        End If

        If Len(strDirection) > 0 Then
            sSQL = sSQL & " AND Direction_of_Survey = '" & Replace(strDirection, "'", "''") & "'"
            mstrUniqueInspectionName = mstrUniqueInspectionName & " [" & strDirection & "]"
        End If
106:    rsST = New ADOR.Recordset

108:    rsST.Open(sSQL, mconPT, _
            ADOR.CursorTypeEnum.adOpenStatic, _
            ADOR.LockTypeEnum.adLockReadOnly)


110:    If rsST.RecordCount > 0 Then
112:        nDuplicateID = 0
114:        If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                nDuplicateID = 0
            ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                ' Overwrite mode returns the matching RunID without asking. Skip mode, and any
                ' behavior value not listed, leave the result at 0.
                nDuplicateID = CLng(rsST.Fields("RunID").Value)
118:
            ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                'set the dup ID to something else so the import
120:            nDuplicateID = -1
122:
            ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then

                'this is the default behavior--ask the user if they
                'want to import or overwrite
124:            sMsg = "An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection."
126:            sMsg = sMsg & vbCrLf & "Would you like to import this inspection record?"

                ' The default cursor is restored before each prompt so it is not left showing a
                ' busy cursor.
                Cursor.Current = Cursors.Default

128:            If MessageBox.Show(sMsg, "Possible Duplicate Inspection", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                    ' Yes to the first question and Yes here returns the existing RunID
                    ' (overwrite). Yes then No returns -1 (import as a new run). No to the first
                    ' question returns 0 (skip).
                    sMsg = "Would you like to overwrite the existing inspection? (Selecting [No] may result in duplicate inspection records.)"
                    Cursor.Current = Cursors.Default

                    If MessageBox.Show(sMsg, "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                        nDuplicateID = CLng(rsST.Fields("RunID").Value)

                    Else

130:                    nDuplicateID = -1

                    End If
                Else
132:                nDuplicateID = 0
                End If
            End If
        Else
136:        nDuplicateID = -1
        End If

138:    rsST.Close()

140:    rsST = Nothing

        PTDuplicateRunFind = nDuplicateID

        Exit Function

ErrHandler:
        Dim sError As String

        ' Retry re-runs the failing statement and Ignore continues after it. Abort matches no
        ' case, so the function ends with its default result of 0, which callers read as skip.
        Select Case Err.Number

            Case 0 'no error
                Exit Function
            Case Else

                sError = "Error " & CStr(Err.Number) & ": " & Err.Description
                sError = sError & vbCrLf & "in PACPExportGrade." & cnstMMP & cnstProc & "."
                sError = sError & _
                    vbCrLf & "The error occurred at line: " & _
                    CStr(Erl())
                Cursor.Current = Cursors.Default
                Select Case MessageBox.Show(sError, _
                                            "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, _
                                            MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Searches Connections for a lateral inspection with the same reference, date and optional
    ''' time, and returns 0, the ConnectionID or -1 under the same rules as PTDuplicateRunFind. With
    ''' an empty lateral name, only the date and time are matched, and "[Unreferenced Lateral]" is
    ''' used in the prompt text.
    ''' </summary>
    Private Function PTLatDuplicateFind(ByVal strLatName As String, _
        ByVal strDate As String, _
        ByVal strTime As String) As Long

        'find out if an Inspection with this matching date time exists in the table
        'return 
        '       0 if skip
        '       0< if overwrite
        '       -1 if import
        'So be afraid of negative numbers in the pipeExportID field

        Dim sSql As String
        Dim rsST As ADOR.Recordset
        Dim nDuplicateID As Long
        Dim sMsg As String

        sSql = "SELECT * FROM Connections WHERE "
        If strLatName.Length > 0 Then
            sSql = sSql & "Lateral_Segment_Reference = '" & Replace(strLatName, "'", "''") & "' AND "
        Else
            strLatName = "[Unreferenced Lateral]"
        End If
        sSql = sSql & "Date = #" & Replace(strDate, "#", "") & "#"

        mstrUniqueInspectionName = strLatName & " inspected on " & strDate
        If strTime.Length > 0 Then
            sSql = sSql & " AND Time = #" & Replace(strTime, "#", "") & "#"
            mstrUniqueInspectionName = mstrUniqueInspectionName & " at " & strTime
        End If


        rsST = New ADOR.Recordset

        Try

            rsST.Open(sSql, mconPT, _
                ADOR.CursorTypeEnum.adOpenStatic, _
                ADOR.LockTypeEnum.adLockReadOnly)


            ' Unlike the run finder, these prompts use MsgBox and do not reset the cursor first.
            If rsST.RecordCount > 0 Then
                nDuplicateID = 0
                If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                    nDuplicateID = 0
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                    nDuplicateID = CLng(rsST.Fields("ConnectionID").Value)
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                    'set the dup ID to something else so the import
                    nDuplicateID = -1
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then
                    'this is the default behavior--ask the user if they
                    'want to import or overwrite
                    sMsg = "An lateral inspection " & mstrUniqueInspectionName & " already exists in the inspection collection."
                    sMsg = sMsg & vbCrLf & "Would you like to import this lateral inspection record?"
                    If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Possible Duplicate Inspection") = MsgBoxResult.Yes Then
                        sMsg = "Would you like to overwrite the existing inspection? (Selecting [No] may result in duplicate inspection records.)"
                        If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Overwrite") = MsgBoxResult.Yes Then
                            nDuplicateID = CLng(rsST.Fields("ConnectionID").Value)
                        Else
                            nDuplicateID = -1
                        End If
                    Else
                        nDuplicateID = 0
                    End If
                End If
            Else
                nDuplicateID = -1
            End If

            rsST.Close()

        Catch ex As System.Runtime.InteropServices.COMException
            ' Only this COM error code is treated as "no duplicate" and returns -1. Any other
            ' error is shown with the SQL text, and the result stays 0 (skip) if the failure
            ' happened while opening.
            If ex.ErrorCode = -2147217913 Then
                'this field doesn't exist in the inspections
                'continue without error
                nDuplicateID = -1
            Else
                Dim msg As String = ex.Message & vbCrLf & "SQL: " & sSql
                MessageBox.Show(msg, "Error opening Recordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        rsST = Nothing

        PTLatDuplicateFind = nDuplicateID

    End Function

    ''' <summary>
    ''' Searches Manholes for an inspection with the same manhole number, date and optional time. It
    ''' returns 0 to skip, the first match's MHID to overwrite, or -1 to import, following
    ''' mdupeBehavior and the same two prompts. Query errors are handled as in PTLatDuplicateFind.
    ''' </summary>
    Private Function PTDuplicateMHFind(ByVal strManholeName As String, _
        ByVal strDate As String, _
        ByVal strTime As String) As Long

        'find out if an Inspection with this matching date time exists in the table
        'return 
        '       0 if skip
        '       0< if overwrite
        '       -1 if import
        'So be afraid of negative numbers in the pipeExportID field

        Dim sSql As String
        Dim rsST As ADOR.Recordset
        Dim nDuplicateID As Long
        Dim sMsg As String

        ' The manhole name is always filtered here, even when it is empty. The lateral finder
        ' instead drops its name filter when the name is empty.
        sSql = "SELECT * FROM Manholes WHERE Manhole_Number = '" & Replace(strManholeName, "'", "''") & "'"
        sSql = sSql & " AND Date = #" & Replace(strDate, "#", "") & "#"

        mstrUniqueInspectionName = strManholeName & " inspected on " & strDate
        If Len(strTime) > 0 Then
            sSql = sSql & " AND Time = #" & Replace(strTime, "#", "") & "#"
            mstrUniqueInspectionName = mstrUniqueInspectionName & " at " & strTime
        End If

        rsST = New ADOR.Recordset

        Try

            rsST.Open(sSql, mconPT, _
                ADOR.CursorTypeEnum.adOpenStatic, _
                ADOR.LockTypeEnum.adLockReadOnly)


            If rsST.RecordCount > 0 Then
                nDuplicateID = 0
                If mdupeBehavior = DuplicateBehaviorConstants.dupeSkip Then
                    nDuplicateID = 0
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeOverwrite Then
                    nDuplicateID = CLng(rsST.Fields("MHID").Value)
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeImport Then
                    'set the dup ID to something else so the import
                    nDuplicateID = -1
                ElseIf mdupeBehavior = DuplicateBehaviorConstants.dupeAsk Then
                    'this is the default behavior--ask the user if they
                    'want to import or overwrite
                    sMsg = "An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection."
                    sMsg = sMsg & vbCrLf & "Would you like to import this inspection record?"
                    If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Possible Duplicate Inspection") = MsgBoxResult.Yes Then
                        sMsg = "Would you like to overwrite the existing inspection? (Selecting [No] may result in duplicate inspection records.)"
                        If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Overwrite") = MsgBoxResult.Yes Then
                            nDuplicateID = CLng(rsST.Fields("MHID").Value)
                        Else
                            nDuplicateID = -1
                        End If
                    Else
                        nDuplicateID = 0
                    End If
                End If
            Else
                nDuplicateID = -1
            End If

            rsST.Close()

        Catch ex As System.Runtime.InteropServices.COMException
            If ex.ErrorCode = -2147217913 Then
                'this field doesn't exist in the inspections
                'continue without error
                nDuplicateID = -1
            Else
                Dim msg As String = ex.Message & vbCrLf & "SQL: " & sSql
                MessageBox.Show(msg, "Error opening Recordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        rsST = Nothing

        PTDuplicateMHFind = nDuplicateID

    End Function

#End Region

End Class
End Namespace
