' Adds the inspections of one source inspection file to the open library and picks the template
' and target path for a new library. AddToLibraryADO opens the source into mconSourceADO and the
' library into gconLibraryADO, then walks Runs, Manholes and Connections in turn. For each record
' it asks DuplicateFound to search the library; a new record is copied by CopyFields, then
' AddChildRecords and AddAttachments copy its dependents, which read mconSourceADO and so must run
' while it is open. Results go back through mstrInspectionAddError, mbIncompatibleTemplates and
' mlngInpectionsAdded rather than a return value.
Imports System.IO

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Looks in the open library (gconLibraryADO) for a record of TableSQL whose key fields hold
    ''' the values of the current record of rs. Returns True when one is found, with its IDField
    ''' value in DuplicateID. Without usable key fields nothing counts as a duplicate.
    ''' </summary>
    Private Function DuplicateFound(ByVal rs As ADOR.Recordset, ByVal KeyFields As System.Collections.Specialized.StringCollection, _
                                    ByVal TableSQL As String, ByVal IDField As String, ByRef DuplicateID As Long) As Boolean
        Dim cmd As ADODB.Command
        Dim rsLibrary As ADODB.Recordset = Nothing
        Dim strWhere As String = ""
        Dim objValue As Object

        ' With no open library, or no key list, every record counts as new and gets inserted.
        If KeyFields Is Nothing OrElse gconLibraryADO Is Nothing OrElse gconLibraryADO.State <> ADODB.ObjectStateEnum.adStateOpen Then Return False
        Try
            cmd = New ADODB.Command
            cmd.ActiveConnection = gconLibraryADO
            For Each strField As String In KeyFields
                ' Blank entries in the key list are skipped, so they add no empty column test.
                If strField.Trim.Length = 0 Then Continue For
                objValue = rs.Fields(strField).Value
                ' A null key gets IS NULL with no parameter, because "= ?" never matches null. The
                ' parameters then line up with the placeholders only for non-null keys. Example:
                ' keys {Date, Street} with Street null give " AND [Date] = ? AND [Street] IS NULL"
                ' and one parameter.
                If objValue Is Nothing OrElse IsDBNull(objValue) Then
                    strWhere &= " AND [" & strField & "] IS NULL"
                Else
                    strWhere &= " AND [" & strField & "] = ?"
                    cmd.Parameters.Append(cmd.CreateParameter(Name:=strField, Value:=objValue))
                End If
            Next
            If strWhere.Length = 0 Then Return False
            ' Substring(4) drops the leading " AND". Example: " AND [Date] = ?" becomes "SELECT *
            ' FROM Runs WHERE [Date] = ?".
            cmd.CommandText = TableSQL & " WHERE" & strWhere.Substring(4)
            rsLibrary = cmd.Execute()
            ' Only the first matching row's ID is returned, so several matches still count as one
            ' duplicate.
            If Not rsLibrary.EOF Then
                DuplicateID = CLng(rsLibrary.Fields(IDField).Value)
                Return True
            End If
            Return False
        Catch ex As Exception
            ' Any failure, such as a key column missing from rs, is logged and reported as no
            ' duplicate, so the record is then inserted.
            NETLog.LogFlow("Duplicate check failed: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)
            Return False
        Finally
            If rsLibrary IsNot Nothing AndAlso rsLibrary.State = ADODB.ObjectStateEnum.adStateOpen Then rsLibrary.Close()
        End Try
    End Function

    ''' <summary>
    ''' Adds the inspections (Runs, Manholes, Connections with their Details, MHRuns and
    ''' Attachments) of the LorriLia file Source to the library Destination. A record whose key
    ''' fields match one already in the library is left out. The structures are compared first
    ''' (once for the whole add when mbDBQuickCompare is set, else per table); a declined conflict
    ''' sets mbIncompatibleTemplates and adds nothing more.
    ''' </summary>
    Private Sub AddToLibraryADO(ByVal Source As String, ByVal Destination As String, ByVal LibraryType As Globals.DatabaseType)
        ' The three arrays are parallel: index i pairs a table with its ID column and inspection
        ' type, so they must keep the same length and order.
        Dim strTables() As String = {"Runs", "Manholes", "Connections"}
        Dim strIDFields() As String = {"RunID", "MHID", "ConnectionID"}
        Dim enuTypes() As General.InspectionType = {General.InspectionType.Mainline, General.InspectionType.Manhole, General.InspectionType.Lateral}
        Dim bQuick As Boolean = mbDBQuickCompare
        Dim bCompared As Boolean = False
        Dim bOpen As Boolean
        Dim rsSource As ADOR.Recordset = Nothing
        Dim rsDest As ADOR.Recordset = Nothing
        Dim lngDuplicates As Long = 0

        ' Both result fields are cleared first, and callers read them after the call returns.
        mstrInspectionAddError = ""
        mbIncompatibleTemplates = False
        Try
            If Not SourceConnectionOpenADO(Source) Then
                mstrInspectionAddError = "Inspection file could not be opened"
                Exit Sub
            End If
            ' For a file library, any open gconLibraryADO is closed and replaced by a new
            ' connection to Destination on every call.
            If LibraryType = Globals.DatabaseType.SQLServerType Then
                bOpen = LibraryConnectionOpenADO(Destination, LibraryType)
            Else
                If gconLibraryADO IsNot Nothing AndAlso gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen Then gconLibraryADO.Close()
                gconLibraryADO = General.ConnectionADO(Destination, False)
                bOpen = (gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen)
            End If
            If Not bOpen Then
                mstrInspectionAddError = "Library could not be opened"
                Exit Sub
            End If

            For i As Integer = 0 To strTables.Length - 1
                rsSource = New ADOR.Recordset
                ' A static cursor is used because RecordCount is read below.
                rsSource.Open("SELECT * FROM " & strTables(i), mconSourceADO, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                rsDest = New ADOR.Recordset
                rsDest.Open(strTables(i), gconLibraryADO, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

                ' With quick compare on, only the first qualifying table is compared. Example: if
                ' Runs is empty and mbStructureOnly is off, Runs is skipped and the comparison
                ' happens on Manholes.
                If Not (bQuick And bCompared) AndAlso (rsSource.RecordCount > 0 Or mbStructureOnly) Then
                    bCompared = True
                    ' Declining stops the whole add, but records inserted for earlier tables stay
                    ' in the library.
                    If DBStructureDifferent(rsSource.Fields, rsDest.Fields) = DialogResult.No Then
                        mbIncompatibleTemplates = True
                        mstrInspectionAddError = "Data structure conflict; not added to the Library"
                        NETLog.LogCustom("Adding [" & Source & "] declined: " & strTables(i) & " structures differ.", 0)
                        Exit For
                    End If
                End If

                Dim scKeys As System.Collections.Specialized.StringCollection = KeyFieldsGet(enuTypes(i))
                Do While Not rsSource.EOF
                    Dim lngDuplicateID As Long
                    Dim lngSourceID As Long = CLng(rsSource.Fields(strIDFields(i)).Value)
                    If DuplicateFound(rsSource, scKeys, "SELECT * FROM " & strTables(i), strIDFields(i), lngDuplicateID) Then
                        lngDuplicates += 1
                        NETLog.LogCustom(strTables(i) & " record " & lngSourceID & " of [" & Source & "] is already in the Library as " & strIDFields(i) & " " & lngDuplicateID & ".", 0)
                    Else
                        rsDest.AddNew()
                        CopyFields(rsSource.Fields, rsDest, strIDFields(i))
                        rsDest.Update()
                        ' CopyFields left the ID column unset, so the value read back after Update
                        ' is the new library ID. The child rows and attachments are linked to that
                        ' ID.
                        Dim lngDestID As Long = CLng(rsDest.Fields(strIDFields(i)).Value)
                        AddChildRecords("Details", "DetailID", strIDFields(i), lngSourceID, lngDestID)
                        ' Details are copied for all three tables, while MHRuns are copied only
                        ' for Manholes.
                        If strTables(i) = "Manholes" Then AddChildRecords("MHRuns", "MHRunID", "MHID", lngSourceID, lngDestID)
                        AddAttachments(lngSourceID, lngDestID, strIDFields(i), Source, LibraryType)
                        ' This counter is not reset here, so it adds up across calls.
                        mlngInpectionsAdded += 1
                        NETLog.LogCustom("Added " & strTables(i) & " record " & lngSourceID & " of [" & Source & "] as " & strIDFields(i) & " " & lngDestID & ".", 0)
                    End If
                    rsSource.MoveNext()
                Loop
                rsSource.Close()
                rsDest.Close()
            Next
            ' The duplicate message is set only when no other error was recorded, so a structure
            ' conflict message takes precedence.
            If lngDuplicates > 0 And mstrInspectionAddError = "" Then
                mstrInspectionAddError = lngDuplicates & " duplicate(s) already in the Library"
            End If
        Catch ex As Exception
            ' An exception ends the add partway through, and rows already inserted are kept.
            mstrInspectionAddError = ex.Message
            NETLog.LogCustom("Error adding [" & Source & "] to the Library: " & ex.ToString, 0)
        Finally
            If rsSource IsNot Nothing AndAlso rsSource.State = ADOR.ObjectStateEnum.adStateOpen Then rsSource.Close()
            If rsDest IsNot Nothing AndAlso rsDest.State = ADOR.ObjectStateEnum.adStateOpen Then
                ' A row left pending by a failure in CopyFields or Update is cancelled before
                ' Close.
                If rsDest.EditMode = ADOR.EditModeEnum.adEditAdd Then rsDest.CancelUpdate()
                rsDest.Close()
            End If
            ' The source connection is closed here, so mconSourceADO cannot be used after this
            ' returns.
            If mconSourceADO IsNot Nothing AndAlso mconSourceADO.State = ADODB.ObjectStateEnum.adStateOpen Then mconSourceADO.Close()
            ' mbStructureOnly lasts for one add only and is reset whatever the outcome.
            mbStructureOnly = False
        End Try
    End Sub

    ''' <summary>Copies the fields that the destination also has, except its own ID field.</summary>
    Private Sub CopyFields(ByVal SourceFields As ADOR.Fields, ByVal rsDest As ADOR.Recordset, ByVal IDField As String)
        ' Names are upper-cased so the match ignores case. Source columns that the library lacks
        ' are skipped instead of throwing.
        Dim DestNames As New List(Of String)
        For Each fld As ADOR.Field In rsDest.Fields
            DestNames.Add(fld.Name.ToUpper)
        Next
        For Each fld As ADOR.Field In SourceFields
            If fld.Name.ToUpper <> IDField.ToUpper AndAlso DestNames.Contains(fld.Name.ToUpper) Then
                rsDest.Fields(fld.Name).Value = fld.Value
            End If
        Next
    End Sub

    ''' <summary>Copies the rows of Table belonging to the source inspection to the new library one.</summary>
    Private Sub AddChildRecords(ByVal Table As String, ByVal OwnIDField As String, ByVal ParentIDField As String, _
                                ByVal SourceID As Long, ByVal DestID As Long)
        Dim cmd As New ADODB.Command
        Dim rsChild As ADODB.Recordset = Nothing
        Dim rsDest As New ADOR.Recordset
        Try
            ' This reads from mconSourceADO and writes to gconLibraryADO, so both must already be
            ' open, as they are inside AddToLibraryADO.
            cmd.ActiveConnection = mconSourceADO
            ' Table and ParentIDField are joined into the SQL text, and only SourceID is passed as
            ' a parameter.
            cmd.CommandText = "SELECT * FROM " & Table & " WHERE " & ParentIDField & " = ?"
            cmd.Parameters.Append(cmd.CreateParameter(Name:=ParentIDField, Value:=SourceID))
            rsChild = cmd.Execute()
            rsDest.Open(Table, gconLibraryADO, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            Do While Not rsChild.EOF
                rsDest.AddNew()
                CopyFields(CType(rsChild.Fields, ADOR.Fields), rsDest, OwnIDField)
                ' The parent ID is written after CopyFields so the child points at the new library
                ' record. Example: a Detail of RunID 12 is saved with RunID 340 when the run was
                ' added as 340.
                rsDest.Fields(ParentIDField).Value = DestID
                rsDest.Update()
                rsChild.MoveNext()
            Loop
        Catch ex As Exception
            ' A failure stops the remaining children of this parent, but rows already copied stay
            ' and the parent still counts as added.
            NETLog.LogCustom("The " & Table & " of " & ParentIDField & " " & SourceID & " could not be added: " & ex.Message, 0)
        Finally
            If rsChild IsNot Nothing AndAlso rsChild.State = ADODB.ObjectStateEnum.adStateOpen Then rsChild.Close()
            If rsDest.State = ADOR.ObjectStateEnum.adStateOpen Then rsDest.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Picks the inspection file that serves as the template of a new library (the first selected
    ''' inspection, or the first listed one) and the path the new library is made at: beside the
    ''' library named in txtLibrary (MakeLibraryFromStaging renames it to that name), else in the
    ''' archive folder, else in the staging folder, named after the template.
    ''' </summary>
    Private Function MakeNewLibraryFromTemplate(ByVal SelectedOnly As Boolean, ByRef TemplateLibrary As String, ByRef NewLibrary As String) As Boolean
        Dim strFolder As String
        TemplateLibrary = ""
        NewLibrary = ""
        ' The list item's Name holds the file path. The first item whose file exists becomes the
        ' template.
        For Each lvwItem As ListViewItem In If(SelectedOnly, CType(lvwInspections.SelectedItems, IEnumerable), lvwInspections.Items)
            If File.Exists(lvwItem.Name) Then
                TemplateLibrary = lvwItem.Name
                Exit For
            End If
        Next
        If TemplateLibrary = "" Then
            NETLog.LogFlow("No inspection found to make a Library from", NETLog.enuCommonEvent.ceNA, 0)
            Return False
        End If
        ' Example: a library "C:\Lib\City.ptl" gives "C:\Lib\City.ptl.new".
        If txtLibrary.Text.Length > 0 Then
            NewLibrary = txtLibrary.Text & ".new"
        Else
            If Directory.Exists(txtArchiveDir.Text) Then
                strFolder = txtArchiveDir.Text
            Else
                ' This goes two folder levels above the template. Example: "D:\Stage\Job1\A.ptd"
                ' gives "D:\Stage", and the new library "D:\Stage\A.ptl".
                strFolder = Path.GetDirectoryName(Path.GetDirectoryName(TemplateLibrary))
            End If
            NewLibrary = Path.Combine(strFolder, Path.GetFileNameWithoutExtension(TemplateLibrary) & ".ptl")
        End If
        NETLog.LogFlow("Making Library [" & NewLibrary & "] from template [" & TemplateLibrary & "]", NETLog.enuCommonEvent.ceNA, 0)
        Return True
    End Function

End Class
End Namespace
